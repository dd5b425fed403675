' Stand-in for Microsoft.VisualBasic.FileSystem.Rename, which .NET's Visual Basic runtime supports on
' Windows only. Being in the program's own root namespace, it is found before the imported member,
' so MoveFile calls it as written. Like Rename, File.Move fails when NewPath already exists.
Module FileSystem

    Public Sub Rename(ByVal OldPath As String, ByVal NewPath As String)
        System.IO.File.Move(OldPath, NewPath)
    End Sub

End Module
