Namespace NavigationArea

    Public Class CNavigationArea
        Inherits CCommonGUIColleague
    End Class

End Namespace
