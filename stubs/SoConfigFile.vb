' Stand-in for the SoConfigFile library, which is not to be had: one XML settings file of
' key and value pairs in a folder under the common application data folder.
Imports System.IO
Imports System.Xml.Linq

Namespace SoConfigFile

    Public Class ConfigFile

        Public Shared ReadOnly Property Instance As New ConfigFile

        Private _FilePath As String
        Private _Document As New XDocument(New XElement("config"))

        ''' <summary>
        ''' Loads fileName from folder under the common application data folder, creating the
        ''' file when it is missing and createIfMissing is True. Both callers pass Nothing as
        ''' options, which is not used.
        ''' </summary>
        Public Sub LoadCommon(ByVal folder As String, ByVal fileName As String, ByVal createIfMissing As Boolean, ByVal options As Object)
            Dim folderPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), folder)
            _FilePath = Path.Combine(folderPath, fileName)
            If File.Exists(_FilePath) Then
                _Document = XDocument.Load(_FilePath)
            Else
                _Document = New XDocument(New XElement("config"))
                If createIfMissing Then
                    Directory.CreateDirectory(folderPath)
                    Save()
                End If
            End If
        End Sub

        Private Function FindSetting(ByVal key As String) As XElement
            Return _Document.Root.Elements("setting").FirstOrDefault(Function(s) CStr(s.Attribute("key")) = key)
        End Function

        Public Function GetValue(ByVal key As String, Optional ByVal defaultValue As String = "") As String
            Dim setting As XElement = FindSetting(key)
            Return If(setting Is Nothing, defaultValue, CStr(setting.Attribute("value")))
        End Function

        Public Sub SetValue(ByVal key As String, ByVal value As String)
            Dim setting As XElement = FindSetting(key)
            If setting Is Nothing Then
                _Document.Root.Add(New XElement("setting", New XAttribute("key", key), New XAttribute("value", value)))
            Else
                setting.SetAttributeValue("value", value)
            End If
        End Sub

        Public Sub Save()
            _Document.Save(_FilePath)
        End Sub

    End Class

End Namespace
