' Declares Evento, a record of a timestamp and a description.
Namespace XMLGenerador.PrintServer
Partial Module PrintServer

    Structure Evento
        Dim Fecha As DateTime
        Dim Descripcion As String

    End Structure

End Module
End Namespace
