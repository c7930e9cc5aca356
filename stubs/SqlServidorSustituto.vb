' SQL Server stand-in. SQL Server can't be had on this machine, so this class runs the T-SQL
' that the data layer sends on an SQLite file through Mono.Data.Sqlite. It rewrites only what
' SQLite reads otherwise: "top N" (moved to a LIMIT at the end of its select), "+" beside a
' string literal (to ||) and a number glued to and/or ("5and" to "5 and"). Values travel as
' parameters @p0, @p1, ...
Imports Mono.Data.Sqlite
Imports System.Text.RegularExpressions

Namespace Global.SqlServidorSustituto

    Public Class ConexionSql
        Implements IDisposable

        Private ReadOnly m_con As SqliteConnection

        Public Sub New(ByVal p_str_archivo As String)
            m_con = New SqliteConnection("Data Source=" & p_str_archivo & ";Version=3;")
            m_con.Open()
        End Sub

        Public Function f_dtt_consultar(ByVal p_str_sql As String, ByVal p_objV_parametros As Object()) As DataTable
            Using cmd As SqliteCommand = f_cmd_crear(p_str_sql, p_objV_parametros)
                Using rdr As SqliteDataReader = cmd.ExecuteReader()
                    Dim dtt As New DataTable()
                    For i As Integer = 0 To rdr.FieldCount - 1
                        Dim str_nombre As String = rdr.GetName(i)
                        Dim int_n As Integer = 1
                        While dtt.Columns.Contains(str_nombre)
                            int_n += 1
                            str_nombre = rdr.GetName(i) & int_n
                        End While
                        dtt.Columns.Add(str_nombre, f_typ_tipo(rdr.GetDataTypeName(i)))
                    Next
                    While rdr.Read()
                        Dim objV(rdr.FieldCount - 1) As Object
                        For i As Integer = 0 To rdr.FieldCount - 1
                            objV(i) = f_obj_valor(rdr, i, dtt.Columns(i).DataType)
                        Next
                        dtt.Rows.Add(objV)
                    End While
                    Return dtt
                End Using
            End Using
        End Function

        Public Function f_int_ejecutar(ByVal p_str_sql As String, ByVal p_objV_parametros As Object()) As Integer
            Using cmd As SqliteCommand = f_cmd_crear(p_str_sql, p_objV_parametros)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>Id of the last row inserted on this connection (SCOPE_IDENTITY()).</summary>
        Public Function f_int_ultimoId() As Integer
            Using cmd As SqliteCommand = f_cmd_crear("select last_insert_rowid()", Nothing)
                Return CInt(cmd.ExecuteScalar())
            End Using
        End Function

        Private Function f_cmd_crear(ByVal p_str_sql As String, ByVal p_objV_parametros As Object()) As SqliteCommand
            Dim cmd As New SqliteCommand(f_str_traducir(p_str_sql), m_con)
            If p_objV_parametros IsNot Nothing Then
                For i As Integer = 0 To p_objV_parametros.Length - 1
                    Dim obj As Object = p_objV_parametros(i)
                    If TypeOf obj Is Boolean Then obj = If(CBool(obj), 1, 0)
                    ' Dates go to SQLite as text to the second, so fractional seconds, which a SQL
                    ' Server datetime parameter keeps, are dropped here.
                    If TypeOf obj Is Date Then obj = CDate(obj).ToString("yyyy-MM-dd HH:mm:ss")
                    cmd.Parameters.AddWithValue("@p" & i, If(obj, DBNull.Value))
                Next
            End If
            Return cmd
        End Function

        ' Declared types of the schema, as the view columns carry them; expressions have none.
        Private Shared Function f_typ_tipo(ByVal p_str_declarado As String) As Type
            Dim str As String = If(p_str_declarado, "").ToUpperInvariant()
            If str.Contains("INT") Then Return GetType(Long)
            If str.Contains("DATE") OrElse str.Contains("TIME") Then Return GetType(Date)
            If str.Contains("REAL") OrElse str.Contains("FLOA") OrElse str.Contains("DOUB") OrElse str.Contains("DEC") OrElse str.Contains("NUM") Then Return GetType(Double)
            If str.Contains("CHAR") OrElse str.Contains("TEXT") OrElse str.Contains("CLOB") Then Return GetType(String)
            Return GetType(Object)
        End Function

        Private Shared Function f_obj_valor(ByVal p_rdr As SqliteDataReader, ByVal p_int_i As Integer, ByVal p_typ As Type) As Object
            If p_rdr.IsDBNull(p_int_i) Then Return DBNull.Value
            Dim obj As Object = p_rdr.GetValue(p_int_i)
            If p_typ Is GetType(Object) Then Return obj
            If p_typ Is GetType(Date) AndAlso TypeOf obj Is String Then Return Date.Parse(CStr(obj), Globalization.CultureInfo.InvariantCulture)
            Return Convert.ChangeType(obj, p_typ, Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Rewrites the T-SQL forms that SQLite reads otherwise; string literals are left as they are.</summary>
        Public Shared Function f_str_traducir(ByVal p_str_sql As String) As String
            Dim lst_partes As New List(Of String)
            ' Split into code and literal parts: even indexes are code, odd ones literals.
            Dim int_inicio As Integer = 0
            Dim bol_literal As Boolean = False
            Dim i As Integer = 0
            While i < p_str_sql.Length
                If p_str_sql(i) = "'"c Then
                    If bol_literal AndAlso i + 1 < p_str_sql.Length AndAlso p_str_sql(i + 1) = "'"c Then
                        i += 2
                        Continue While
                    End If
                    If bol_literal Then
                        lst_partes.Add(p_str_sql.Substring(int_inicio, i + 1 - int_inicio))
                        int_inicio = i + 1
                    Else
                        lst_partes.Add(p_str_sql.Substring(int_inicio, i - int_inicio))
                        int_inicio = i
                    End If
                    bol_literal = Not bol_literal
                End If
                i += 1
            End While
            lst_partes.Add(p_str_sql.Substring(int_inicio))
            For j As Integer = 0 To lst_partes.Count - 1 Step 2
                Dim str_codigo As String = Regex.Replace(lst_partes(j), "\b(\d+)(and|or)\b", "$1 $2", RegexOptions.IgnoreCase)
                If j > 0 Then str_codigo = Regex.Replace(str_codigo, "^\s*\+", "||")
                ' Only a + that touches a string literal on either side becomes ||; a + between
                ' two columns or parameters is left as it is, and SQLite then adds them as
                ' numbers, whereas SQL Server concatenates two strings with it.
                If j < lst_partes.Count - 1 Then str_codigo = Regex.Replace(str_codigo, "\+\s*$", "||")
                lst_partes(j) = str_codigo
            Next
            Return f_str_moverTop(String.Concat(lst_partes))
        End Function

        ' "select [distinct] top N ..." becomes "select [distinct] ... limit N", the limit placed
        ' where that select ends: at the parenthesis that closes it, or at the end of the text.
        Private Shared Function f_str_moverTop(ByVal p_str_sql As String) As String
            ' Only a plain digit count after top is moved; top (@n), a parenthesised count or top
            ' N percent, all of which SQL Server accepts, are left in the text unchanged.
            Dim rgx As New Regex("\bselect\s+(distinct\s+)?top\s+(\d+)\s+", RegexOptions.IgnoreCase)
            Dim mat As Match = rgx.Match(p_str_sql)
            While mat.Success
                Dim int_fin As Integer = p_str_sql.Length
                Dim int_nivel As Integer = 0
                Dim bol_literal As Boolean = False
                For k As Integer = mat.Index + mat.Length To p_str_sql.Length - 1
                    Dim chr As Char = p_str_sql(k)
                    If chr = "'"c Then bol_literal = Not bol_literal
                    If bol_literal Then Continue For
                    If chr = "("c Then int_nivel += 1
                    If chr = ")"c Then
                        int_nivel -= 1
                        If int_nivel < 0 Then
                            int_fin = k
                            Exit For
                        End If
                    End If
                Next
                Dim str_select As String = "select " & mat.Groups(1).Value
                p_str_sql = p_str_sql.Substring(0, mat.Index) & str_select & p_str_sql.Substring(mat.Index + mat.Length, int_fin - mat.Index - mat.Length) &
                    " limit " & mat.Groups(2).Value & p_str_sql.Substring(int_fin)
                mat = rgx.Match(p_str_sql)
            End While
            Return p_str_sql
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            m_con.Dispose()
        End Sub
    End Class
End Namespace
