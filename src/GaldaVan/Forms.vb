Imports GaldaVan.GaldaVan
Imports ASBaseLibrary

Namespace Global.GaldaVan
Partial Class Page1
End Class

Partial Class Page2
End Class
End Namespace
