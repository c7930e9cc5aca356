-- Schema of the third-parties module (SQLite). Every table has id, id_empresa, active,
-- usuarioModificacion, fechaModificacion, then its own columns. Booleans are INTEGER 0/1, dates
-- DATETIME as 'yyyy-MM-dd HH:mm:ss'. A foreign key holds 0 when it points nowhere (the code
-- filters "id_usuario=0", "id_sucursal=0", "id_equipo=0"). Each table has a view vw_<table>:
-- the table's columns plus joined columns named <othertable>_<column> (left joins).

-- General -------------------------------------------------------------------------------------

create table gen_empresa (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  empresa TEXT, id_empresaPadre INTEGER NOT NULL DEFAULT 0);

create table gen_tabla (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  tabla TEXT, multiempresa INTEGER NOT NULL DEFAULT 0);

create table gen_config (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  nombre TEXT, grupo TEXT, valor TEXT);

create table gen_relacion (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  tabla TEXT, campo TEXT, tablaReferencia TEXT);

create table gen_zona (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  zona TEXT);

-- Security ------------------------------------------------------------------------------------

create table seg_perfil (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  perfil TEXT, paraCliente INTEGER NOT NULL DEFAULT 0, paraProveedor INTEGER NOT NULL DEFAULT 0);

create table seg_permiso (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  id_perfil INTEGER NOT NULL DEFAULT 0, tabla TEXT, accion TEXT);

create table seg_cargo (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  cargo TEXT, estecnico INTEGER NOT NULL DEFAULT 0, escomercial INTEGER NOT NULL DEFAULT 0, escoordinador INTEGER NOT NULL DEFAULT 0, esadministrativo INTEGER NOT NULL DEFAULT 0);

create table seg_usuario (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  usuario TEXT, clave TEXT, nombre TEXT, email TEXT, direccion TEXT, telefono TEXT,
  id_perfil INTEGER NOT NULL DEFAULT 0, id_cargo INTEGER NOT NULL DEFAULT 0, id_zona INTEGER NOT NULL DEFAULT 0, id_usuarioJefe INTEGER NOT NULL DEFAULT 0,
  accesoActivo INTEGER NOT NULL DEFAULT 1, cambiarClave INTEGER NOT NULL DEFAULT 0, sexo INTEGER NOT NULL DEFAULT 0, habilitado INTEGER NOT NULL DEFAULT 1);

create table seg_preferencia (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  id_usuario INTEGER NOT NULL DEFAULT 0, nombre TEXT, valor TEXT);

-- profiles a partner's users may get (crearUsuario offers only these when the partner has any)
create table seg_perfil_tercero (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  id_perfil INTEGER NOT NULL DEFAULT 0, id_tercero INTEGER NOT NULL DEFAULT 0);

-- Third parties -------------------------------------------------------------------------------

create table ter_estadoTercero (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  estadoTercero TEXT);

create table ter_tercero (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  tercero TEXT, nombrecorto TEXT, identificacion TEXT,
  esCliente INTEGER NOT NULL DEFAULT 0, esProveedor INTEGER NOT NULL DEFAULT 0, esFabricante INTEGER NOT NULL DEFAULT 0, esProspecto INTEGER NOT NULL DEFAULT 0,
  id_estadoTercero INTEGER NOT NULL DEFAULT 0, id_zona INTEGER NOT NULL DEFAULT 0, id_usuario_asesor INTEGER NOT NULL DEFAULT 0,
  direccion TEXT, telefono TEXT, fax TEXT, email TEXT);

-- branches form a tree through id_sucursal (the parent; 0 = top level). codigorecursiva is the
-- branch's path code: a branch's descendants have codes that start with it.
create table ter_sucursal (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  id_tercero INTEGER NOT NULL DEFAULT 0, id_sucursal INTEGER NOT NULL DEFAULT 0, sucursal TEXT, sucursal_codigo TEXT, codigorecursiva TEXT,
  id_zona INTEGER NOT NULL DEFAULT 0, id_usuario_asesor INTEGER NOT NULL DEFAULT 0, id_usuario_tecnico INTEGER NOT NULL DEFAULT 0,
  contacto TEXT, telefono TEXT, fax TEXT, email TEXT, direccion TEXT);

create table ter_cargoContacto (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  cargoContacto TEXT);

-- id_usuario: the contact's login (0 = none); accesoactivo: web access enabled; codigoAcceso:
-- SHA1 hash of the access code.
create table ter_contacto (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  id_tercero INTEGER NOT NULL DEFAULT 0, id_usuario INTEGER NOT NULL DEFAULT 0, contacto TEXT, cargo TEXT, id_cargoContacto INTEGER NOT NULL DEFAULT 0,
  telefono TEXT, telefonomovil TEXT, fax TEXT, email TEXT, direccion TEXT, accesoactivo INTEGER NOT NULL DEFAULT 0, codigoAcceso TEXT);

create table ter_contacto_sucursal (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  id_contacto INTEGER NOT NULL DEFAULT 0, id_sucursal INTEGER NOT NULL DEFAULT 0);

-- Catalogues ----------------------------------------------------------------------------------

create table cat_listaprecio (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  listaprecio TEXT);

create table ter_tercero_listaprecio (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  id_tercero INTEGER NOT NULL DEFAULT 0, id_listaprecio INTEGER NOT NULL DEFAULT 0);

create table cat_subtipocatalogo (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  subtipocatalogo TEXT);

-- equipment catalogue (models); the dot is part of the product's table name
create table [cat_catalogo.equipo] (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  [catalogo.equipo] TEXT, manejahorometro INTEGER NOT NULL DEFAULT 0, garantiaHoras INTEGER NOT NULL DEFAULT 0,
  id_subTipoCatalogo INTEGER NOT NULL DEFAULT 0, id_tercero_fabricante INTEGER NOT NULL DEFAULT 0);

create table cat_versionequipo (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  versionequipo TEXT);

create table cat_sistema (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  sistema TEXT);

-- Equipment -----------------------------------------------------------------------------------

-- id_tercero: owner; id_tercero_comprador: the partner that bought it; id_equipo: parent
-- equipment (0 = none).
create table equ_equipo (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  equipo TEXT, equipo_serial TEXT, [id_catalogo.equipo] INTEGER NOT NULL DEFAULT 0,
  id_tercero INTEGER NOT NULL DEFAULT 0, id_sucursal INTEGER NOT NULL DEFAULT 0, id_equipo INTEGER NOT NULL DEFAULT 0,
  id_tercero_comprador INTEGER NOT NULL DEFAULT 0, id_zona INTEGER NOT NULL DEFAULT 0,
  id_versionequipo INTEGER NOT NULL DEFAULT 0, id_sistema INTEGER NOT NULL DEFAULT 0,
  ubicacion TEXT, nombreContacto TEXT, telefonoContacto TEXT, horometroactual INTEGER NOT NULL DEFAULT 0,
  vencimientoGarantiaDistribuidor_ff DATETIME, garantiaCancelada INTEGER NOT NULL DEFAULT 0);

-- Documents and contracts ---------------------------------------------------------------------

-- document states; the code treats codes 'CER' (closed) and 'CAN' (cancelled) as not open
create table doc_estadotipodocumento (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  estadotipodocumento TEXT, estadotipodocumento_codigo TEXT);

create table doc_documento_cotizacion (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  numero TEXT, fecha DATETIME, id_tercero_cliente INTEGER NOT NULL DEFAULT 0, id_sucursal INTEGER NOT NULL DEFAULT 0, id_contacto INTEGER NOT NULL DEFAULT 0,
  id_estadotipodocumento INTEGER NOT NULL DEFAULT 0, valor REAL NOT NULL DEFAULT 0);

create table doc_documento_solicitud (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  numero TEXT, fecha DATETIME, id_tercero_cliente INTEGER NOT NULL DEFAULT 0, id_sucursal INTEGER NOT NULL DEFAULT 0, id_contacto INTEGER NOT NULL DEFAULT 0,
  id_equipo INTEGER NOT NULL DEFAULT 0, id_estadotipodocumento INTEGER NOT NULL DEFAULT 0, descripcion TEXT);

create table doc_documento_ot (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  numero TEXT, fecha DATETIME, id_tercero_cliente INTEGER NOT NULL DEFAULT 0, id_sucursal INTEGER NOT NULL DEFAULT 0, id_contacto INTEGER NOT NULL DEFAULT 0,
  id_equipo INTEGER NOT NULL DEFAULT 0, id_estadotipodocumento INTEGER NOT NULL DEFAULT 0, descripcion TEXT);

create table cnt_contrato (id INTEGER PRIMARY KEY AUTOINCREMENT, id_empresa INTEGER NOT NULL DEFAULT 1, active INTEGER NOT NULL DEFAULT 1, usuarioModificacion INTEGER, fechaModificacion DATETIME,
  contrato TEXT, id_tercero INTEGER NOT NULL DEFAULT 0, id_sucursal INTEGER NOT NULL DEFAULT 0, fechaInicio DATETIME, fechaFin DATETIME, valor REAL NOT NULL DEFAULT 0);

-- Views ---------------------------------------------------------------------------------------

create view vw_gen_empresa as select * from gen_empresa;
create view vw_gen_tabla as select * from gen_tabla;
create view vw_gen_config as select * from gen_config;
create view vw_gen_relacion as select * from gen_relacion;
create view vw_gen_zona as select * from gen_zona;
create view vw_seg_perfil as select * from seg_perfil;
create view vw_seg_permiso as select * from seg_permiso;
create view vw_seg_cargo as select * from seg_cargo;
create view vw_seg_preferencia as select * from seg_preferencia;
create view vw_ter_estadoTercero as select * from ter_estadoTercero;
create view vw_ter_cargoContacto as select * from ter_cargoContacto;
create view vw_cat_listaprecio as select * from cat_listaprecio;
create view vw_cat_subtipocatalogo as select * from cat_subtipocatalogo;
create view vw_cat_versionequipo as select * from cat_versionequipo;
create view vw_cat_sistema as select * from cat_sistema;
create view vw_doc_estadotipodocumento as select * from doc_estadotipodocumento;

create view vw_seg_usuario as
select u.*,
  p.perfil as seg_perfil_perfil, p.paraCliente as seg_perfil_paraCliente, p.paraProveedor as seg_perfil_paraProveedor,
  c.cargo as seg_cargo_cargo, z.zona as gen_zona_zona, j.usuario as seg_usuario_jefe_usuario
from seg_usuario u
  left join seg_perfil p on p.id = u.id_perfil
  left join seg_cargo c on c.id = u.id_cargo
  left join gen_zona z on z.id = u.id_zona
  left join seg_usuario j on j.id = u.id_usuarioJefe;

create view vw_seg_perfil_tercero as
select pt.*, p.perfil as seg_perfil_perfil, p.paraCliente as seg_perfil_paraCliente, p.paraProveedor as seg_perfil_paraProveedor,
  t.tercero as ter_tercero_tercero
from seg_perfil_tercero pt
  left join seg_perfil p on p.id = pt.id_perfil
  left join ter_tercero t on t.id = pt.id_tercero;

create view vw_ter_tercero as
select t.*, e.estadoTercero as ter_estadoTercero_estadoTercero, z.zona as gen_zona_zona, a.usuario as seg_usuario_asesor_usuario
from ter_tercero t
  left join ter_estadoTercero e on e.id = t.id_estadoTercero
  left join gen_zona z on z.id = t.id_zona
  left join seg_usuario a on a.id = t.id_usuario_asesor;

create view vw_ter_sucursal as
select s.*, t.tercero as ter_tercero_tercero, t.nombrecorto as ter_tercero_nombrecorto,
  p.sucursal as ter_sucursal_padre_sucursal, z.zona as gen_zona_zona,
  a.usuario as seg_usuario_asesor_usuario, tc.usuario as seg_usuario_tecnico_usuario
from ter_sucursal s
  left join ter_tercero t on t.id = s.id_tercero
  left join ter_sucursal p on p.id = s.id_sucursal
  left join gen_zona z on z.id = s.id_zona
  left join seg_usuario a on a.id = s.id_usuario_asesor
  left join seg_usuario tc on tc.id = s.id_usuario_tecnico;

create view vw_ter_contacto as
select c.*, t.tercero as ter_tercero_tercero, t.nombrecorto as ter_tercero_nombrecorto,
  cc.cargoContacto as ter_cargoContacto_cargoContacto,
  u.usuario as seg_usuario_usuario, u.id_perfil as seg_usuario_id_perfil, u.id_cargo as seg_usuario_id_cargo,
  u.habilitado as seg_usuario_habilitado, p.perfil as seg_perfil_perfil
from ter_contacto c
  left join ter_tercero t on t.id = c.id_tercero
  left join ter_cargoContacto cc on cc.id = c.id_cargoContacto
  left join seg_usuario u on u.id = c.id_usuario
  left join seg_perfil p on p.id = u.id_perfil;

create view vw_ter_contacto_sucursal as
select cs.*,
  c.contacto as ter_contacto_contacto, c.cargo as ter_contacto_cargo, c.telefono as ter_contacto_telefono,
  c.telefonomovil as ter_contacto_telefonomovil, c.fax as ter_contacto_fax, c.email as ter_contacto_email,
  c.direccion as ter_contacto_direccion, c.id_usuario as ter_contacto_id_usuario, c.id_tercero as ter_contacto_id_tercero,
  c.accesoactivo as ter_contacto_accesoactivo, c.active as ter_contacto_active,
  s.sucursal as ter_sucursal_sucursal, s.sucursal_codigo as ter_sucursal_sucursal_codigo, s.id_tercero as ter_sucursal_id_tercero,
  s.active as ter_sucursal_active
from ter_contacto_sucursal cs
  left join ter_contacto c on c.id = cs.id_contacto
  left join ter_sucursal s on s.id = cs.id_sucursal;

create view vw_ter_tercero_listaprecio as
select tl.*, l.listaprecio as cat_listaprecio_listaprecio, t.tercero as ter_tercero_tercero
from ter_tercero_listaprecio tl
  left join cat_listaprecio l on l.id = tl.id_listaprecio
  left join ter_tercero t on t.id = tl.id_tercero;

create view [vw_cat_catalogo.equipo] as
select c.*, st.subtipocatalogo as cat_subtipocatalogo_subtipocatalogo, f.tercero as ter_tercero_fabricante_tercero
from [cat_catalogo.equipo] c
  left join cat_subtipocatalogo st on st.id = c.id_subTipoCatalogo
  left join ter_tercero f on f.id = c.id_tercero_fabricante;

create view vw_equ_equipo as
select e.*,
  c.[catalogo.equipo] as [cat_catalogo.equipo_catalogo.equipo],
  ifnull(c.manejahorometro, 0) as [cat_catalogo.equipo_manejahorometro],
  c.garantiaHoras as [cat_catalogo.equipo_garantiaHoras],
  c.id_subTipoCatalogo as cat_catalogo_equipo_id_subTipoCatalogo,
  c.id_tercero_fabricante as cat_catalogo_equipo_id_tercero_fabricante,
  st.subtipocatalogo as cat_subtipocatalogo_subtipocatalogo,
  v.versionequipo as cat_versionequipo_versionequipo, si.sistema as cat_sistema_sistema,
  t.tercero as ter_tercero_tercero, t.nombrecorto as ter_tercero_nombrecorto,
  tc.tercero as ter_tercero_comprador_tercero, tc.nombrecorto as ter_tercero_comprador_tercero_nombrecorto,
  s.sucursal as ter_sucursal_sucursal, s.codigorecursiva as ter_sucursal_codigorecursiva,
  z.zona as gen_zona_zona, p.equipo as equ_equipo_padre_equipo
from equ_equipo e
  left join [cat_catalogo.equipo] c on c.id = e.[id_catalogo.equipo]
  left join cat_subtipocatalogo st on st.id = c.id_subTipoCatalogo
  left join cat_versionequipo v on v.id = e.id_versionequipo
  left join cat_sistema si on si.id = e.id_sistema
  left join ter_tercero t on t.id = e.id_tercero
  left join ter_tercero tc on tc.id = e.id_tercero_comprador
  left join ter_sucursal s on s.id = e.id_sucursal
  left join gen_zona z on z.id = e.id_zona
  left join equ_equipo p on p.id = e.id_equipo;

-- The document views also carry the document's columns prefixed with the table name, the way
-- the code filters them (doc_documento_ot_id_tercero_cliente, ...).
create view vw_doc_documento_cotizacion as
select d.*,
  d.numero as doc_documento_cotizacion_numero, d.fecha as doc_documento_cotizacion_fecha,
  d.id_tercero_cliente as doc_documento_cotizacion_id_tercero_cliente, d.id_sucursal as doc_documento_cotizacion_id_sucursal,
  d.id_contacto as doc_documento_cotizacion_id_contacto, d.valor as doc_documento_cotizacion_valor,
  d.id_estadotipodocumento as doc_documento_cotizacion_id_estadotipodocumento,
  e.estadotipodocumento as doc_documento_cotizacion_doc_estadotipodocumento_estadotipodocumento,
  e.estadotipodocumento_codigo as doc_documento_cotizacion_doc_estadotipodocumento_estadotipodocumento_codigo,
  t.tercero as ter_tercero_tercero, s.sucursal as ter_sucursal_sucursal
from doc_documento_cotizacion d
  left join doc_estadotipodocumento e on e.id = d.id_estadotipodocumento
  left join ter_tercero t on t.id = d.id_tercero_cliente
  left join ter_sucursal s on s.id = d.id_sucursal;

create view vw_doc_documento_solicitud as
select d.*,
  d.numero as doc_documento_solicitud_numero, d.fecha as doc_documento_solicitud_fecha,
  d.id_tercero_cliente as doc_documento_solicitud_id_tercero_cliente, d.id_sucursal as doc_documento_solicitud_id_sucursal,
  d.id_contacto as doc_documento_solicitud_id_contacto, d.id_equipo as doc_documento_solicitud_id_equipo,
  d.id_estadotipodocumento as doc_documento_solicitud_id_estadotipodocumento,
  e.estadotipodocumento as doc_documento_solicitud_doc_estadotipodocumento_estadotipodocumento,
  e.estadotipodocumento_codigo as doc_documento_solicitud_doc_estadotipodocumento_estadotipodocumento_codigo,
  t.tercero as ter_tercero_tercero, s.sucursal as ter_sucursal_sucursal
from doc_documento_solicitud d
  left join doc_estadotipodocumento e on e.id = d.id_estadotipodocumento
  left join ter_tercero t on t.id = d.id_tercero_cliente
  left join ter_sucursal s on s.id = d.id_sucursal;

create view vw_doc_documento_ot as
select d.*,
  d.numero as doc_documento_ot_numero, d.fecha as doc_documento_ot_fecha,
  d.id_tercero_cliente as doc_documento_ot_id_tercero_cliente, d.id_sucursal as doc_documento_ot_id_sucursal,
  d.id_contacto as doc_documento_ot_id_contacto, d.id_equipo as doc_documento_ot_id_equipo,
  d.id_estadotipodocumento as doc_documento_ot_id_estadotipodocumento,
  e.estadotipodocumento as doc_documento_ot_doc_estadotipodocumento_estadotipodocumento,
  e.estadotipodocumento_codigo as doc_documento_ot_doc_estadotipodocumento_estadotipodocumento_codigo,
  t.tercero as ter_tercero_tercero, s.sucursal as ter_sucursal_sucursal
from doc_documento_ot d
  left join doc_estadotipodocumento e on e.id = d.id_estadotipodocumento
  left join ter_tercero t on t.id = d.id_tercero_cliente
  left join ter_sucursal s on s.id = d.id_sucursal;

create view vw_cnt_contrato as
select k.*, t.tercero as ter_tercero_tercero, s.sucursal as ter_sucursal_sucursal
from cnt_contrato k
  left join ter_tercero t on t.id = k.id_tercero
  left join ter_sucursal s on s.id = k.id_sucursal;
