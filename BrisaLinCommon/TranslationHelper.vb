Imports System.Globalization
Imports System.IO

''' <summary>
''' Translates the reports' English titles into the language of the current UI culture, where a
''' table for that language ships in this assembly as an embedded "xx.txt" of "English|Other" lines.
''' </summary>
Public Class TranslationHelper

    Private Shared ReadOnly _tables As New Dictionary(Of String, Dictionary(Of String, String))

    ''' <summary>
    ''' The table's entry for the text, or the text unchanged when there is none.
    ''' </summary>
    Public Shared Function TranslateIfNecessary(ByVal text As String) As String
        Dim table As Dictionary(Of String, String) = GetTable(CultureInfo.CurrentUICulture.TwoLetterISOLanguageName)
        Dim translated As String = Nothing
        If table IsNot Nothing AndAlso table.TryGetValue(text, translated) Then
            Return translated
        End If
        Return text
    End Function

    ''' <summary>
    ''' Loads a language's table once; Nothing when none ships.
    ''' </summary>
    Private Shared Function GetTable(ByVal language As String) As Dictionary(Of String, String)
        SyncLock _tables
            If Not _tables.ContainsKey(language) Then
                Dim table As Dictionary(Of String, String) = Nothing
                Dim stream As Stream = GetType(TranslationHelper).Assembly.GetManifestResourceStream(language & ".txt")
                If stream IsNot Nothing Then
                    table = New Dictionary(Of String, String)
                    Using reader As New StreamReader(stream)
                        Do While reader.Peek() >= 0
                            Dim pair() As String = reader.ReadLine().Split("|"c)
                            If pair.Length = 2 Then table(pair(0)) = pair(1)
                        Loop
                    End Using
                End If
                _tables(language) = table
            End If
            Return _tables(language)
        End SyncLock
    End Function

End Class
