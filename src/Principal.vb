''' <summary>
''' Entry point that passes this assembly's name and its folder, backslash-terminated, to
''' ChercheCheminJaws.
''' </summary>
Module Principal
    Sub Main()
        ChercheCheminJaws(My.Application.Info.AssemblyName, My.Application.Info.DirectoryPath & "\")
    End Sub
End Module
