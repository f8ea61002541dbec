#Region "Catalog"
''' <summary>
''' Represents a catalog defined by a company (customer)
''' </summary>
Public Class Catalog
    ''' <summary>
    ''' Set only by the constructor and exposed through read-only properties, so a catalog does not
    ''' change once built.
    ''' </summary>
    Private _id As String
    Private _name As String
    Private _saleEnabled As Boolean
    Friend Sub New(id As String, name As String, saleEnabled As Boolean)
        _id = id
        _name = name
        _saleEnabled = saleEnabled
    End Sub
    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property
    Public ReadOnly Property Id As String
        Get
            Return _id
        End Get
    End Property

    Public ReadOnly Property SaleEnabled As Boolean
        Get
            Return _saleEnabled
        End Get
    End Property

    ''' <summary>
    ''' Example: Name "Winter" and Id "W1" give "Winter (W1)".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Name + " (" + Id + ")"
    End Function
End Class
#End Region ' Catalog

#Region "GSerializer"
''' <summary>
''' Stores one XML file per type and code; save, load and delete all go through MakeFilename, so the
''' same code always reaches the same file.
''' </summary>
Public Class GSerializer(Of T)
    Public Sub New()
    End Sub

    Public Function GetGAutomatLocalPath() As String
        ' The season code is read at each call, so once GB.ActiveSeasonCode changes, files saved
        ' under another season are no longer found.
        Return System.IO.Path.Combine(GB.GLocalPath, "LocalDB\" + GB.ActiveSeasonCode + "\GAutomat")
    End Function

    Public Function MakeFilename(code As String) As String
        ' Example: T = Catalog and code "A" give Catalog_A.xml; only the simple type name is used,
        ' without its namespace.
        Return System.IO.Path.Combine(GetGAutomatLocalPath(), GetType(T).Name + "_" + code + ".xml")
    End Function

    Public Sub SaveObject(request As T, code As String)
        ' The folder has to exist before FileMode.Create can open the file; an existing folder is
        ' left as is.
        System.IO.Directory.CreateDirectory(GetGAutomatLocalPath())
        Dim fileUrl As String = MakeFilename(code)
        Dim serial = New System.Xml.Serialization.XmlSerializer(GetType(T))
        Using fileStr As New System.IO.FileStream(fileUrl, System.IO.FileMode.Create)
            serial.Serialize(fileStr, request)
        End Using
    End Sub

    Public Function LoadObject(code As String) As T
        Dim fileUrl As String = MakeFilename(code)
        ' A missing file yields Nothing, the default of T, rather than an error.
        If Not System.IO.File.Exists(fileUrl) Then
            Return Nothing
        Else
            Dim res As T
            Using fileStr As New System.IO.FileStream(fileUrl, System.IO.FileMode.Open)
                Dim serial = New System.Xml.Serialization.XmlSerializer(GetType(T))
                res = DirectCast(serial.Deserialize(fileStr), T)
            End Using
            Return res
        End If
    End Function
    Public Sub DeleteFile(code As String)
        Dim fileUrl As String = MakeFilename(code)
        ' Any failure here is traced as a warning and not rethrown, so callers carry on.
        Try
            System.IO.File.Delete(fileUrl)
        Catch ex As Exception
            GGlobal.Trace(GBasicCS.TraceLevel.Warning, "Cannot delete file {0} : {1}", fileUrl, ex)
        End Try
    End Sub
End Class
#End Region ' GSerializer
