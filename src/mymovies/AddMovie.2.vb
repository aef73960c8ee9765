Imports System.Web

Namespace mymovies
Partial Public Class AddMovie
    Inherits System.Windows.Forms.Form

End Class
End Namespace
