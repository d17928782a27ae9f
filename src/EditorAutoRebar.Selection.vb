Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Partial Public Class EditorAutoRebar

    ''' <summary>
    ''' Selects, without prompting, every entity of the given DXF name that carries xdata of the
    ''' given application.
    ''' </summary>
    Public Shared Function SelectAllAutorebarEntities(ByVal doc As Document, ByVal dxfName As String, ByVal appName As String) As PromptSelectionResult
        Dim filter As New SelectionFilter(New TypedValue() {New TypedValue(0, dxfName), New TypedValue(1001, appName)})
        Return doc.Editor.SelectAll(filter)
    End Function

    ''' <summary>
    ''' Admits what NEWSCALE rescales: polylines with rebar xdata, and lines with mark or call
    ''' xdata.
    ''' </summary>
    Public Shared Function AutoRebarSelectionFilter() As SelectionFilter
        Dim values As TypedValue() = {
            New TypedValue(-4, "<OR"),
            New TypedValue(-4, "<AND"), New TypedValue(0, "LWPOLYLINE"), New TypedValue(1001, XdataAutoRebar.XdataAppNameRebar), New TypedValue(-4, "AND>"),
            New TypedValue(-4, "<AND"), New TypedValue(0, "LINE"), New TypedValue(1001, XdataAutoRebar.XdataAppNameMark), New TypedValue(-4, "AND>"),
            New TypedValue(-4, "<AND"), New TypedValue(0, "LINE"), New TypedValue(1001, XdataAutoRebar.XdataAppNameCall), New TypedValue(-4, "AND>"),
            New TypedValue(-4, "OR>")}
        Return New SelectionFilter(values)
    End Function

End Class
