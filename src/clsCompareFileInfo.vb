''' <summary>
''' Orders the files of the saved list by name, so each record stands beside its attachments,
''' whose names start with the record's name.
''' </summary>
Public Class clsCompareFileInfo
    Implements System.Collections.IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Return String.Compare(DirectCast(x, System.IO.FileInfo).Name, DirectCast(y, System.IO.FileInfo).Name)
    End Function
End Class
