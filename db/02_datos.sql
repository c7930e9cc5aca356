-- Base rows that the code reads: company, tables, profiles, permissions, parameters, relations,
-- document states and the administrator. No sample partners (the tests and the README bring
-- their own).

insert into gen_empresa (id, empresa, id_empresaPadre) values (1, 'Empresa principal', 0);

-- No table is multi-company: lists are not filtered by company.
insert into gen_tabla (tabla, multiempresa) values
  ('gen_config', 0), ('gen_zona', 0), ('seg_usuario', 0), ('seg_perfil', 0), ('seg_perfil_tercero', 0),
  ('seg_cargo', 0), ('ter_tercero', 0), ('ter_sucursal', 0), ('ter_contacto', 0), ('ter_contacto_sucursal', 0),
  ('ter_tercero_listaprecio', 0), ('ter_estadoTercero', 0), ('ter_cargoContacto', 0), ('cat_listaprecio', 0),
  ('cat_catalogo.equipo', 0), ('cat_subtipocatalogo', 0), ('cat_versionequipo', 0), ('cat_sistema', 0),
  ('equ_equipo', 0), ('doc_documento_cotizacion', 0), ('doc_documento_solicitud', 0), ('doc_documento_ot', 0),
  ('cnt_contrato', 0);

-- Profiles. The controls hard-code profile 3 as the external one: a partner's contacts tab lists
-- contacts with no user or a user whose profile is for clients or providers, the internal
-- contacts tabs list contacts whose user's profile is not 3, and a branch's contacts tab lists
-- contacts with no user or a profile-3 user. So profile 3 is the only external profile, for
-- clients and providers alike (both flags on); 1 and 2 are staff.
--   1 Administrador: everything.   2 Comercial: staff, cannot delete.   3 Cliente / Proveedor: external login.
insert into seg_perfil (id, perfil, paraCliente, paraProveedor) values
  (1, 'Administrador', 0, 0),
  (2, 'Comercial', 0, 0),
  (3, 'Cliente / Proveedor', 1, 1);

-- Permissions: every table/action the controls ask about.
insert into seg_permiso (id_perfil, tabla, accion) values
  (1, 'ter_contacto', 'crear'), (1, 'ter_contacto', 'editar'), (1, 'ter_contacto', 'eliminar'),
  (1, 'ter_contacto', 'crearUsuario'), (1, 'ter_contacto', 'ter_actMasiva'),
  (1, 'ter_sucursal', 'crear'), (1, 'ter_sucursal', 'editar'), (1, 'ter_sucursal', 'eliminar'),
  (1, 'equ_equipo', 'crear'), (1, 'equ_equipo', 'editar'),
  (1, 'inc_contactosInternos', 'crear'), (1, 'inc_contactosInternos', 'guardar'),
  (2, 'ter_contacto', 'crear'), (2, 'ter_contacto', 'editar'),
  (2, 'ter_contacto', 'crearUsuario'), (2, 'ter_contacto', 'ter_actMasiva'),
  (2, 'ter_sucursal', 'crear'), (2, 'ter_sucursal', 'editar'),
  (2, 'equ_equipo', 'crear'), (2, 'equ_equipo', 'editar'),
  (2, 'inc_contactosInternos', 'crear'), (2, 'inc_contactosInternos', 'guardar');

-- General parameters.
insert into gen_config (nombre, grupo, valor) values
  ('administrarContactosXJerarquia', 'documentos', '0'),
  ('cotizarClientesAsociados', 'documentos', '0'),
  ('CREARTERCEROCONTACTOASIGNARUSUARIO', 'suc', 'true'),
  ('claveExigeMayusculas', 'seguridad', '0'),
  ('claveExigeNumeros', 'seguridad', '0'),
  ('claveExigeSimbolos', 'seguridad', '0');

-- Columns that point at a partner, a branch or a contact (unify moves these).
insert into gen_relacion (tabla, campo, tablaReferencia) values
  ('ter_sucursal', 'id_tercero', 'ter_tercero'),
  ('ter_sucursal', 'id_sucursal', 'ter_sucursal'),
  ('ter_contacto', 'id_tercero', 'ter_tercero'),
  ('ter_contacto_sucursal', 'id_contacto', 'ter_contacto'),
  ('ter_contacto_sucursal', 'id_sucursal', 'ter_sucursal'),
  ('ter_tercero_listaprecio', 'id_tercero', 'ter_tercero'),
  ('seg_perfil_tercero', 'id_tercero', 'ter_tercero'),
  ('cat_catalogo.equipo', 'id_tercero_fabricante', 'ter_tercero'),
  ('equ_equipo', 'id_tercero', 'ter_tercero'),
  ('equ_equipo', 'id_tercero_comprador', 'ter_tercero'),
  ('equ_equipo', 'id_sucursal', 'ter_sucursal'),
  ('doc_documento_cotizacion', 'id_tercero_cliente', 'ter_tercero'),
  ('doc_documento_cotizacion', 'id_sucursal', 'ter_sucursal'),
  ('doc_documento_cotizacion', 'id_contacto', 'ter_contacto'),
  ('doc_documento_solicitud', 'id_tercero_cliente', 'ter_tercero'),
  ('doc_documento_solicitud', 'id_sucursal', 'ter_sucursal'),
  ('doc_documento_solicitud', 'id_contacto', 'ter_contacto'),
  ('doc_documento_ot', 'id_tercero_cliente', 'ter_tercero'),
  ('doc_documento_ot', 'id_sucursal', 'ter_sucursal'),
  ('doc_documento_ot', 'id_contacto', 'ter_contacto'),
  ('cnt_contrato', 'id_tercero', 'ter_tercero'),
  ('cnt_contrato', 'id_sucursal', 'ter_sucursal');

-- Document states ('CER' and 'CAN' are the ones the summary counts as not open).
insert into doc_estadotipodocumento (id, estadotipodocumento, estadotipodocumento_codigo) values
  (1, 'Abierto', 'ABI'), (2, 'Cerrado', 'CER'), (3, 'Cancelado', 'CAN');

-- The administrator. No password: the sign-in stand-in checks none.
insert into seg_usuario (id, usuario, nombre, email, id_perfil, accesoActivo, cambiarClave, habilitado) values
  (1, 'admin', 'Administrador', 'admin@localhost', 1, 1, 0, 1);
