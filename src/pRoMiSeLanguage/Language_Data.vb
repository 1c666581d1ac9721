Namespace pRoMiSeLanguage
    'The page only declares a list of these
    Public Class Language_Data
    End Class
End Namespace
