' Declares XMLGen, an empty public class in namespace XMLGenerador.
Namespace XMLGenerador
Public Class XMLGen

End Class
End Namespace
