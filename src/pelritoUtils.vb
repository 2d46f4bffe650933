''' <summary>
''' Returns the folder that holds the running assembly's file.
''' </summary>
Module pelritoUtils

    Public Function GetMyDaldarixFolder() As String
        Return IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

End Module
