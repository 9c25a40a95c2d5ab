Imports System.IO.Compression

Namespace XMLGenerador
Partial Module PDFServer


End Module
End Namespace
