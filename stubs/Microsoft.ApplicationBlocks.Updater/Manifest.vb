' Part of the stand-in for the Updater Application Block: the manifest read by CheckForUpdates.
' ApplicationUpdaterManager.vb describes its XML.
Imports System.Collections.ObjectModel
Imports System.Xml

Public Class Manifest
    Public ReadOnly Application As ApplicationManifest
    Public ReadOnly Files As New FileManifestCollection()
    ''' <summary>
    ''' Only manifests marked Apply are downloaded and activated.
    ''' </summary>
    Public Apply As Boolean

    Friend Sub New(ByVal element As XmlElement, ByVal manifestLocation As Uri)
        Application = New ApplicationManifest(element.SelectSingleNode("application/@location").Value)
        Dim filesBase As XmlNode = element.SelectSingleNode("files/@base")
        Dim baseUri As New Uri(manifestLocation, If(filesBase Is Nothing, "", filesBase.Value))
        For Each file As XmlElement In element.SelectNodes("files/file")
            Files.Add(New FileManifest(file, baseUri))
        Next
    End Sub
End Class

Public Class ApplicationManifest
    Public ReadOnly Location As String

    Friend Sub New(ByVal location As String)
        Me.Location = location
    End Sub
End Class

Public Class FileManifestCollection
    Inherits Collection(Of FileManifest)
End Class

Public Class FileManifest
    Public ReadOnly Source As String
    ''' <summary>
    ''' The file element's attributes besides source, in the manifest's order.
    ''' </summary>
    Public ReadOnly Attributes As XmlAttribute()
    Friend ReadOnly Location As Uri

    Friend Sub New(ByVal element As XmlElement, ByVal baseUri As Uri)
        Source = element.GetAttribute("source")
        Location = New Uri(baseUri, Source)
        Attributes = element.Attributes.Cast(Of XmlAttribute)().Where(Function(a) a.Name <> "source").ToArray()
    End Sub
End Class
