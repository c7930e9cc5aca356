Namespace Global.capadatos.samm_datos

    ''' <summary>A partner (client, provider, manufacturer and/or prospect). Table ter_tercero.</summary>
    Public Class ter_tercero
        Inherits Entidad

        ''' <summary>
        ''' Form without a record id; the user is the only argument to the base.
        ''' </summary>
        Public Sub New(ByVal p_int_usuario As Integer)
            MyBase.New("ter_tercero", p_int_usuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            MyBase.New("ter_tercero", p_int_id, p_int_usuario)
        End Sub

        ''' <summary>
        ''' The four role flags are independent columns, so a partner can hold several roles at
        ''' once; each role has its own summary function below.
        ''' </summary>
        Public Property a_bol_esCliente() As Boolean
            Get
                Return f_bol("esCliente")
            End Get
            Set(ByVal value As Boolean)
                s_valor("esCliente", value)
            End Set
        End Property

        Public Property a_bol_esProveedor() As Boolean
            Get
                Return f_bol("esProveedor")
            End Get
            Set(ByVal value As Boolean)
                s_valor("esProveedor", value)
            End Set
        End Property

        Public Property a_bol_esFabricante() As Boolean
            Get
                Return f_bol("esFabricante")
            End Get
            Set(ByVal value As Boolean)
                s_valor("esFabricante", value)
            End Set
        End Property

        Public Property a_bol_esProspecto() As Boolean
            Get
                Return f_bol("esProspecto")
            End Get
            Set(ByVal value As Boolean)
                s_valor("esProspecto", value)
            End Set
        End Property

        Public Property a_int_id_zona() As Integer
            Get
                Return f_int("id_zona")
            End Get
            Set(ByVal value As Integer)
                s_valor("id_zona", value)
            End Set
        End Property

        Public Property a_str_direccion() As String
            Get
                Return f_str("direccion")
            End Get
            Set(ByVal value As String)
                s_valor("direccion", value)
            End Set
        End Property

        Public Property a_str_telefono() As String
            Get
                Return f_str("telefono")
            End Get
            Set(ByVal value As String)
                s_valor("telefono", value)
            End Set
        End Property

        Public Property a_str_fax() As String
            Get
                Return f_str("fax")
            End Get
            Set(ByVal value As String)
                s_valor("fax", value)
            End Set
        End Property

        ' ---- Summary of a partner: rows of descripcion (a key of res_etiquetas_ter) and dato ----

        ''' <summary>
        ''' Client summary, 8 rows that the control reads by index: 0 branches, 1 contacts,
        ''' 2 equipment, 3 contracts, 4 value of the quotes of the last p_int_meses months,
        ''' 5 requests "open/total", 6 work orders "open/total", 7 quotes. Open = state code
        ''' neither CER nor CAN.
        ''' </summary>
        Public Shared Function f_dtt_resumenCliente(ByVal p_int_id As Integer, ByVal p_int_meses As Integer, ByVal p_str_empresa As String) As DataTable
            ' Rows are appended in a fixed order because the control reads them by position.
            ' Moving or inserting a row shifts every index after it.
            Dim dtt As DataTable = f_dtt_crearResumen()
            ' Every count sends the partner id as @p0; f_obj_dato appends the company as the next
            ' parameter.
            s_agregar(dtt, "resumen_sucursales", f_str_contar("ter_sucursal", "id_tercero=@p0", p_str_empresa, p_int_id))
            s_agregar(dtt, "resumen_contactos", f_str_contar("ter_contacto", "id_tercero=@p0", p_str_empresa, p_int_id))
            s_agregar(dtt, "resumen_equipos", f_str_contar("equ_equipo", "id_tercero=@p0", p_str_empresa, p_int_id))
            s_agregar(dtt, "resumen_contratos", f_str_contar("cnt_contrato", "id_tercero=@p0", p_str_empresa, p_int_id))
            ' @p1 is today minus p_int_meses months, so 3 gives quotes from the last three months.
            ' coalesce turns "no quotes" into 0, so f_str_valor's CDbl never receives DBNull; the
            ' company then becomes @p2.
            s_agregar(dtt, "resumen_valorCotizacionesMeses", f_str_valor(f_obj_dato("coalesce(sum(valor),0)", "doc_documento_cotizacion", "id_tercero_cliente=@p0 and fecha>=@p1", p_str_empresa, p_int_id, Date.Today.AddMonths(-p_int_meses))))
            ' Shown as "open/total", for example "3/5", and built from the vw_ view of the table.
            s_agregar(dtt, "resumen_solicitudes", f_str_abiertosTotal("doc_documento_solicitud", p_int_id, p_str_empresa))
            s_agregar(dtt, "resumen_ots", f_str_abiertosTotal("doc_documento_ot", p_int_id, p_str_empresa))
            ' Counts every quote of the client regardless of date, unlike the windowed value in
            ' row 4.
            s_agregar(dtt, "resumen_cotizaciones", f_str_contar("doc_documento_cotizacion", "id_tercero_cliente=@p0", p_str_empresa, p_int_id))
            Return dtt
        End Function

        ''' <summary>Provider summary: branches, contacts, price lists, equipment it bought (id_tercero_comprador).</summary>
        Public Shared Function f_dtt_resumenProveedor(ByVal p_int_id As Integer, ByVal p_str_empresa As String) As DataTable
            ' Uses its own keys and row order, so the control has to read this table differently
            ' from the client one.
            Dim dtt As DataTable = f_dtt_crearResumen()
            s_agregar(dtt, "resumen_sucursales", f_str_contar("ter_sucursal", "id_tercero=@p0", p_str_empresa, p_int_id))
            s_agregar(dtt, "resumen_contactos", f_str_contar("ter_contacto", "id_tercero=@p0", p_str_empresa, p_int_id))
            s_agregar(dtt, "resumen_listasPrecio", f_str_contar("ter_tercero_listaprecio", "id_tercero=@p0", p_str_empresa, p_int_id))
            ' Equipment counts here by the buyer column, not by the owner column id_tercero used
            ' for clients.
            s_agregar(dtt, "resumen_equiposComprados", f_str_contar("equ_equipo", "id_tercero_comprador=@p0", p_str_empresa, p_int_id))
            Return dtt
        End Function

        ''' <summary>Manufacturer summary: equipment models it makes, equipment of those models.</summary>
        Public Shared Function f_dtt_resumenFabricante(ByVal p_int_id As Integer, ByVal p_str_empresa As String) As DataTable
            Dim dtt As DataTable = f_dtt_crearResumen()
            ' f_obj_dato brackets the whole name, so [cat_catalogo.equipo] is one identifier
            ' containing a dot, not a schema and a table.
            s_agregar(dtt, "resumen_catalogosFabricados", f_str_contar("cat_catalogo.equipo", "id_tercero_fabricante=@p0", p_str_empresa, p_int_id))
            ' The view exposes the catalogue's manufacturer under a prefixed column name, so
            ' equipment is matched through its model.
            s_agregar(dtt, "resumen_equiposFabricados", f_str_contar("vw_equ_equipo", "cat_catalogo_equipo_id_tercero_fabricante=@p0", p_str_empresa, p_int_id))
            Return dtt
        End Function

        ''' <summary>Prospect summary: quotes (a number, which the control links), their total value, date of the last one.</summary>
        Public Shared Function f_dtt_resumenProspecto(ByVal p_int_id As Integer, ByVal p_str_empresa As String) As DataTable
            Dim dtt As DataTable = f_dtt_crearResumen()
            s_agregar(dtt, "resumen_cotizaciones", f_str_contar("doc_documento_cotizacion", "id_tercero_cliente=@p0", p_str_empresa, p_int_id))
            ' Unlike the client summary, the sum covers quotes of every date.
            s_agregar(dtt, "resumen_valorCotizaciones", f_str_valor(f_obj_dato("coalesce(sum(valor),0)", "doc_documento_cotizacion", "id_tercero_cliente=@p0", p_str_empresa, p_int_id)))
            ' max over no rows gives DBNull, and then the date row holds "".
            Dim obj_fecha As Object = f_obj_dato("max(fecha)", "doc_documento_cotizacion", "id_tercero_cliente=@p0", p_str_empresa, p_int_id)
            Dim str_fecha As String = ""
            If Not IsDBNull(obj_fecha) Then
                ' The provider may return a Date or a string. A string is parsed with the
                ' invariant culture, and the output format yyyy-MM-dd is the same in every
                ' culture.
                Dim dat_fecha As Date = If(TypeOf obj_fecha Is Date, CDate(obj_fecha), Date.Parse(CStr(obj_fecha), Globalization.CultureInfo.InvariantCulture))
                str_fecha = dat_fecha.ToString("yyyy-MM-dd")
            End If
            s_agregar(dtt, "resumen_ultimaCotizacion", str_fecha)
            Return dtt
        End Function

        ''' <summary>
        ''' Both columns are strings, so counts, amounts and dates are all stored as display text.
        ''' </summary>
        Private Shared Function f_dtt_crearResumen() As DataTable
            Dim dtt As New DataTable("resumen")
            dtt.Columns.Add("descripcion", GetType(String))
            dtt.Columns.Add("dato", GetType(String))
            Return dtt
        End Function

        Private Shared Sub s_agregar(ByVal p_dtt As DataTable, ByVal p_str_clave As String, ByVal p_str_dato As String)
            p_dtt.Rows.Add(p_str_clave, p_str_dato)
        End Sub

        ''' <summary>
        ''' First value of "select expresion from [tabla] where active=1 and (condicion)", narrowed
        ''' to the company when one is given; p_objV are the condition's @p0, @p1, ...
        ''' </summary>
        Private Shared Function f_obj_dato(ByVal p_str_expresion As String, ByVal p_str_tabla As String, ByVal p_str_condicion As String, ByVal p_str_empresa As String, ByVal ParamArray p_objV() As Object) As Object
            ' A copy is made so the company value can be appended without changing the caller's
            ' array.
            Dim lst As New List(Of Object)(p_objV)
            ' The condition is wrapped in parentheses so an "or" inside it cannot escape active=1.
            ' The table name is placed in brackets.
            Dim str_sql As String = "select " & p_str_expresion & " from [" & p_str_tabla & "] where active=1 and (" & p_str_condicion & ")"
            ' Only a numeric company narrows the query; "" or text adds no filter. The placeholder
            ' index is the count of values so far: with @p0 and @p1 in use, the company becomes
            ' @p2.
            If IsNumeric(p_str_empresa) Then
                str_sql &= " and id_empresa=@p" & lst.Count
                lst.Add(CInt(p_str_empresa))
            End If
            ' Every caller passes an aggregate (count, coalesce(sum), max), which returns exactly
            ' one row even when nothing matches, so Rows(0) exists.
            Return Conexion.f_dtt_consultar(str_sql, lst.ToArray()).Rows(0)(0)
        End Function

        Private Shared Function f_str_contar(ByVal p_str_tabla As String, ByVal p_str_condicion As String, ByVal p_str_empresa As String, ByVal ParamArray p_objV() As Object) As String
            ' The ParamArray is forwarded as an array, keeping @p0, @p1... in order; no matches
            ' yield "0".
            Return CStr(f_obj_dato("count(*)", p_str_tabla, p_str_condicion, p_str_empresa, p_objV))
        End Function

        ''' <summary>"open/total" documents of the client; open = state code neither CER nor CAN (or no state).</summary>
        Private Shared Function f_str_abiertosTotal(ByVal p_str_tabla As String, ByVal p_int_id As Integer, ByVal p_str_empresa As String) As String
            ' View columns carry the table name as a prefix: for doc_documento_ot the condition is
            ' doc_documento_ot_id_tercero_cliente=@p0 on vw_doc_documento_ot.
            Dim str_cliente As String = p_str_tabla & "_id_tercero_cliente=@p0"
            ' coalesce to '' makes documents with no state count as open. CER and CAN go in as @p1
            ' and @p2, and the company follows as @p3.
            Dim str_abiertos As String = f_str_contar("vw_" & p_str_tabla, str_cliente & " and coalesce(" & p_str_tabla & "_doc_estadotipodocumento_estadotipodocumento_codigo,'') not in (@p1,@p2)", p_str_empresa, p_int_id, "CER", "CAN")
            ' The total count uses only @p0, so here the company becomes @p1. For example, 5
            ' documents with 2 closed or cancelled give "3/5".
            Return str_abiertos & "/" & f_str_contar("vw_" & p_str_tabla, str_cliente, p_str_empresa, p_int_id)
        End Function

        Private Shared Function f_str_valor(ByVal p_obj As Object) As String
            ' Up to two decimals and grouped thousands, using the current culture's separators:
            ' 1234.567 gives "1,234.57", 0 gives "0".
            Return CDbl(p_obj).ToString("#,##0.##")
        End Function

    End Class
End Namespace
