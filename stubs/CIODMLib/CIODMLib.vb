' Stand-in for CIODMLib, the administration library of the Windows Indexing Service. The
' catalog is only declared by elvobexlib, never created; the search itself goes through the
' ixsso stand-in.
Namespace CIODMLib

    Public Class CatAdm
    End Class

End Namespace
