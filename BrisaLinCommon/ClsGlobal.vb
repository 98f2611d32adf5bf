Imports System.Configuration
Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' The program's shared state. The program makes one and hands it to each report.
''' </summary>
Public Class ClsGlobal

    Private ReadOnly _settings As New UserSettings()

    ''' <summary>
    ''' The user's settings, stored per user so that a ClsGlobal made later reads them back.
    ''' </summary>
    Public ReadOnly Property Settings As UserSettings
        Get
            Return _settings
        End Get
    End Property

    ''' <summary>
    ''' The MD5 of the file's bytes as 32 lowercase hexadecimal digits.
    ''' </summary>
    Public Shared Function MD5CalcFile(ByVal path As String) As String
        Using md5 As MD5 = MD5.Create(), stream As FileStream = File.OpenRead(path)
            Return BitConverter.ToString(md5.ComputeHash(stream)).Replace("-", "").ToLowerInvariant()
        End Using
    End Function

    ''' <summary>
    ''' Appends the time, the style and the message as a line to the error log in the user's
    ''' application-data folder. Never throws.
    ''' </summary>
    Public Shared Sub RecordError(ByVal message As String, ByVal style As MsgBoxStyle)
        Try
            Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "BrisaLin")
            Directory.CreateDirectory(folder)
            File.AppendAllText(Path.Combine(folder, "errors.log"), Date.Now.ToString("s") & vbTab & style.ToString() & vbTab & message.Replace(Environment.NewLine, " ") & Environment.NewLine)
        Catch
        End Try
    End Sub

End Class

''' <summary>
''' The user-scoped settings that the reports read and save.
''' </summary>
Public NotInheritable Class UserSettings
    Inherits ApplicationSettingsBase

    ''' <summary>
    ''' The company logo file the user chose; empty by default.
    ''' </summary>
    <UserScopedSetting(), DefaultSettingValue("")>
    Public Property LogoPath As String
        Get
            Return CStr(Me("LogoPath"))
        End Get
        Set(ByVal value As String)
            Me("LogoPath") = value
        End Set
    End Property

End Class
