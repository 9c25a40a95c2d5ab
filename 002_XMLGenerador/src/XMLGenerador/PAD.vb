Imports System.Net.Mail
Imports System.IO,System.Security.Cryptography
Imports System.BitConverter

Namespace XMLGenerador
Partial Module PAD
End Module
End Namespace
