Imports System.Resources

Namespace Global.Resources

    ''' <summary>The module's texts, one store (textos.resx) whose keys are "file.key".</summary>
    Public Class Textos

        ''' <summary>
        ''' Created once and shared by every wrapper class below. It reads the embedded store
        ''' samm_componentes.Resources.textos from this assembly, and IgnoreCase makes lookups
        ''' ignore letter case, so "res_mensajes.ErrorGuardar" finds "res_mensajes.errorGuardar".
        ''' </summary>
        Private Shared ReadOnly m_rsm As New ResourceManager("samm_componentes.Resources.textos", GetType(Textos).Assembly) With {.IgnoreCase = True}

        ''' <summary>Text of the key in the file; the key itself when it has none.</summary>
        Public Shared Function f_str_texto(ByVal p_str_archivo As String, ByVal p_str_clave As String) As String
            ' The lookup key is the file, a dot and the key, so ("res_mensajes", "errorGuardar")
            ' asks for "res_mensajes.errorGuardar". GetString answers for the current UI culture
            ' and returns Nothing when no entry has that name. In that case the bare key
            ' "errorGuardar" is shown instead of a blank, and a caller cannot tell a missing text
            ' from one that equals its key.
            Return If(m_rsm.GetString(p_str_archivo & "." & p_str_clave), p_str_clave)
        End Function

    End Class

    ''' <summary>
    ''' Each property in these classes calls f_str_texto on every read, passing its class name as
    ''' the file and a literal key. Nothing is cached, so the culture in effect at the moment of
    ''' reading decides the text.
    ''' </summary>
    Public Class res_etiquetas_seg

        ''' <summary>
        ''' The key literal, not the property name, is what must match the store, so renaming the
        ''' property leaves the lookup unchanged.
        ''' </summary>
        Public Shared ReadOnly Property confirmarContraseña() As String
            Get
                Return Textos.f_str_texto("res_etiquetas_seg", "confirmarContraseña")
            End Get
        End Property

    End Class

    Public Class res_etiquetas_ter

        ''' <summary>
        ''' This is read under "res_etiquetas_ter.pop_crearUsuario". If that entry is absent, the
        ''' caption reads "pop_crearUsuario".
        ''' </summary>
        Public Shared ReadOnly Property pop_crearUsuario() As String
            Get
                Return Textos.f_str_texto("res_etiquetas_ter", "pop_crearUsuario")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Message texts, all under the "res_mensajes" prefix. Each property name repeats its key, so
    ''' adding a message means adding both an entry named res_mensajes.&lt;key&gt; to the store and
    ''' a property here.
    ''' </summary>
    Public Class res_mensajes

        Public Shared ReadOnly Property confirmarAceptar() As String
            Get
                Return Textos.f_str_texto("res_mensajes", "confirmarAceptar")
            End Get
        End Property

        Public Shared ReadOnly Property confirmarEliminacion() As String
            Get
                Return Textos.f_str_texto("res_mensajes", "confirmarEliminacion")
            End Get
        End Property

        Public Shared ReadOnly Property contactoCreado() As String
            Get
                Return Textos.f_str_texto("res_mensajes", "contactoCreado")
            End Get
        End Property

        ''' <summary>
        ''' The password messages keep the ñ in both name and key, so the store's entries must carry
        ''' the same character. IgnoreCase folds letter case but does not treat ñ and n as equal.
        ''' </summary>
        Public Shared ReadOnly Property contraseñaDiferente() As String
            Get
                Return Textos.f_str_texto("res_mensajes", "contraseñaDiferente")
            End Get
        End Property

        Public Shared ReadOnly Property contraseñaMalConstruida() As String
            Get
                Return Textos.f_str_texto("res_mensajes", "contraseñaMalConstruida")
            End Get
        End Property

        Public Shared ReadOnly Property contraseñaMayuscula() As String
            Get
                Return Textos.f_str_texto("res_mensajes", "contraseñaMayuscula")
            End Get
        End Property

        Public Shared ReadOnly Property contraseñaNumeros() As String
            Get
                Return Textos.f_str_texto("res_mensajes", "contraseñaNumeros")
            End Get
        End Property

        Public Shared ReadOnly Property contraseñaSimbolos() As String
            Get
                Return Textos.f_str_texto("res_mensajes", "contraseñaSimbolos")
            End Get
        End Property

        Public Shared ReadOnly Property contraseñaVacia() As String
            Get
                Return Textos.f_str_texto("res_mensajes", "contraseñaVacia")
            End Get
        End Property

        Public Shared ReadOnly Property errorGuardar() As String
            Get
                Return Textos.f_str_texto("res_mensajes", "errorGuardar")
            End Get
        End Property

        Public Shared ReadOnly Property existeLogin() As String
            Get
                Return Textos.f_str_texto("res_mensajes", "existeLogin")
            End Get
        End Property

        Public Shared ReadOnly Property noSeleccionUsuario() As String
            Get
                Return Textos.f_str_texto("res_mensajes", "noSeleccionUsuario")
            End Get
        End Property

        ''' <summary>
        ''' The key keeps its mixed casing "usuarioNOactivoCorto". Because IgnoreCase is set, the
        ''' store may spell it in any case.
        ''' </summary>
        Public Shared ReadOnly Property usuarioNOactivoCorto() As String
            Get
                Return Textos.f_str_texto("res_mensajes", "usuarioNOactivoCorto")
            End Get
        End Property

        Public Shared ReadOnly Property usuarioVacio() As String
            Get
                Return Textos.f_str_texto("res_mensajes", "usuarioVacio")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' These keys are looked up as "res_metadata." plus the key, for example
    ''' "res_metadata.ter_sucursal_telefono". When an entry is absent, the caption shows the raw key
    ''' with its underscores.
    ''' </summary>
    Public Class res_metadata

        Public Shared ReadOnly Property cat_catalogo_equipo_catalogo_equipo() As String
            Get
                Return Textos.f_str_texto("res_metadata", "cat_catalogo_equipo_catalogo_equipo")
            End Get
        End Property

        Public Shared ReadOnly Property equ_equipo_equipo() As String
            Get
                Return Textos.f_str_texto("res_metadata", "equ_equipo_equipo")
            End Get
        End Property

        Public Shared ReadOnly Property equ_equipo_equipo_serial() As String
            Get
                Return Textos.f_str_texto("res_metadata", "equ_equipo_equipo_serial")
            End Get
        End Property

        Public Shared ReadOnly Property seg_usuario_clave() As String
            Get
                Return Textos.f_str_texto("res_metadata", "seg_usuario_clave")
            End Get
        End Property

        Public Shared ReadOnly Property ter_sucursal_contacto() As String
            Get
                Return Textos.f_str_texto("res_metadata", "ter_sucursal_contacto")
            End Get
        End Property

        Public Shared ReadOnly Property ter_sucursal_direccion() As String
            Get
                Return Textos.f_str_texto("res_metadata", "ter_sucursal_direccion")
            End Get
        End Property

        Public Shared ReadOnly Property ter_sucursal_id_zona() As String
            Get
                Return Textos.f_str_texto("res_metadata", "ter_sucursal_id_zona")
            End Get
        End Property

        Public Shared ReadOnly Property ter_sucursal_numero_equipos() As String
            Get
                Return Textos.f_str_texto("res_metadata", "ter_sucursal_numero_equipos")
            End Get
        End Property

        Public Shared ReadOnly Property ter_sucursal_sucursal() As String
            Get
                Return Textos.f_str_texto("res_metadata", "ter_sucursal_sucursal")
            End Get
        End Property

        Public Shared ReadOnly Property ter_sucursal_telefono() As String
            Get
                Return Textos.f_str_texto("res_metadata", "ter_sucursal_telefono")
            End Get
        End Property

        Public Shared ReadOnly Property ter_tercero_clasificacion() As String
            Get
                Return Textos.f_str_texto("res_metadata", "ter_tercero_clasificacion")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Mail template texts: a subject and a body read as two separate entries. Each can be missing
    ''' on its own and then falls back to its own key.
    ''' </summary>
    Public Class res_plantillaMail

        Public Shared ReadOnly Property asunto_recordarClave() As String
            Get
                Return Textos.f_str_texto("res_plantillaMail", "asunto_recordarClave")
            End Get
        End Property

        Public Shared ReadOnly Property cuerpo_recordarClave() As String
            Get
                Return Textos.f_str_texto("res_plantillaMail", "cuerpo_recordarClave")
            End Get
        End Property

    End Class
End Namespace
