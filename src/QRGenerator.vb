' Declares a memberless class beside an import of the QRCoder library.
Imports QRCoder
Public Class QRGenerator

End Class
