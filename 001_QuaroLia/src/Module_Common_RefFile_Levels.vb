''' <summary>
''' Posts the name of each level in InRoadsData.Levels as a status message.
''' </summary>
Module Module_Common_RefFile_Levels

    Sub Show_Common_Ref_File_Levels()

        For Each thisLevel In InRoadsData.Levels
            SendMessage("Common Level - " & thisLevel.Name)
        Next

    End Sub

End Module
