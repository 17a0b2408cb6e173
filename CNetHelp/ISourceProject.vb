''' <summary>
''' Describes a project by its names, type, folder and file, exposes its items as a Collection, and
''' saves it.
''' </summary>
Interface ISourceProject

    ReadOnly Property Name() As String
    ReadOnly Property ProjectItemsCustomCollection() As Collection
    ReadOnly Property Folder() As String
    ReadOnly Property FileName() As String

    Sub Save(Optional ByVal FileName As String = "")

    ReadOnly Property UniqueName() As String
    ReadOnly Property ProjectType() As String

End Interface
