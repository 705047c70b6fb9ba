Namespace ASP
    ''' <summary>
    ''' The page's Level and Type selects. Mono's HtmlSelect drops its static option items whenever it is
    ''' data-bound, even with no DataSource (.NET keeps them); the repeaters bind every row, which left the
    ''' selects empty. This one binds only when it has a DataSource. The page class's New HtmlSelect() finds
    ''' it first, being in the same namespace.
    ''' </summary>
    Public Class HtmlSelect
        Inherits System.Web.UI.HtmlControls.HtmlSelect

        Protected Overrides Sub OnDataBinding(ByVal e As EventArgs)
            If DataSource IsNot Nothing Then MyBase.OnDataBinding(e)
        End Sub
    End Class
End Namespace
