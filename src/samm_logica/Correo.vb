Imports System.Net.Mail
Imports System.Net.Configuration
Imports System.Configuration

Namespace Global.samm_logica.samm_notificacion

    ''' <summary>A message to send and its recipients.</summary>
    Public Class CorreoModel
        Public m_strV_destinatarios As New List(Of String)
        Public m_msg_mail As MailMessage
    End Class

    ''' <summary>Sends mail through SmtpClient as web.config (system.net/mailSettings) sets it.</summary>
    Public Class Correo

        Private ReadOnly m_str_sitioWeb As String
        Private ReadOnly m_str_empresa As String

        Public Sub New(ByVal p_str_sitioWeb As String, ByVal p_str_empresa As String)
            m_str_sitioWeb = p_str_sitioWeb
            m_str_empresa = p_str_empresa
        End Sub

        ''' <summary>
        ''' Fills the template's {0}, {1}, ... with the values ({n} after them is the site address)
        ''' as the message body and sends it; "" on success, else the error text.
        ''' </summary>
        Public Function f_str_enviarEMail(ByVal p_obj_correo As CorreoModel, ByVal p_str_plantilla As String, ByVal p_strV_valores As String(), ByVal p_int_usuario As Integer) As String
            Try
                Dim msg As MailMessage = p_obj_correo.m_msg_mail
                msg.Body = String.Format(p_str_plantilla, p_strV_valores.Concat({m_str_sitioWeb}).ToArray())
                For Each str_destinatario As String In p_obj_correo.m_strV_destinatarios
                    If Not msg.To.Any(Function(d) d.Address = str_destinatario) Then msg.To.Add(str_destinatario)
                Next
                Dim obj_smtp As SmtpSection = CType(ConfigurationManager.GetSection("system.net/mailSettings/smtp"), SmtpSection)
                If msg.From Is Nothing Then msg.From = New MailAddress(obj_smtp.From)
                Using cli As New SmtpClient()
                    ' Mono's SmtpClient does not take the delivery method and pickup folder from the config.
                    cli.DeliveryMethod = obj_smtp.DeliveryMethod
                    If cli.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory Then
                        Dim str_carpeta As String = obj_smtp.SpecifiedPickupDirectory.PickupDirectoryLocation
                        If str_carpeta.StartsWith("~") Then
                            str_carpeta = Web.Hosting.HostingEnvironment.MapPath(str_carpeta)
                            IO.Directory.CreateDirectory(str_carpeta)
                        End If
                        cli.PickupDirectoryLocation = str_carpeta
                    End If
                    cli.Send(msg)
                End Using
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

    End Class
End Namespace
