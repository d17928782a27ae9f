' Registers the add-in's custom behaviour with AutoCAD's overrule system, so that plain entities
' tagged with this program's xdata draw, explode and list as reinforcement objects. Rebar
' overrules attach to Polyline and single section bars to DBPoint. Marks, calls and section-bar
' groups all share the Line class and are told apart only by the xdata application name each
' overrule filters on. Each Register method creates its overrule once, keeps it in a shared field,
' adds it to the runtime and then sets its filter. RegisterAllOverrules runs those methods and
' finally switches global overruling on; without that switch none of the registered overrules is
' consulted.
Imports Autodesk.AutoCAD.DatabaseServices

Public Class AutoRebarOverrules

  Private Const boolRebarDrawableOverrule As Boolean = True
  Private Const boolRebarExplodeOverrule As Boolean = True
  Private Const boolRebarOsnapOverrule As Boolean = False
  Private Const boolRebarPropertiesOverrule As Boolean = True
  Private Const boolMarkDrawableOverrule As Boolean = True
  Private Const boolMarkExplodeOverrule As Boolean = True
  Private Const boolMarkPropertiesOverrule As Boolean = True
  Private Const boolCallDrawableOverrule As Boolean = True
  Private Const boolCallExplodeOverrule As Boolean = True
  Private Const boolCallPropertiesOverrule As Boolean = True
  Private Const boolSecBarDrawableOverrule As Boolean = True
  Private Const boolSecBarExplodeOverrule As Boolean = True
  Private Const boolSecBarsDrawableOverrule As Boolean = True
  Private Const boolSecBarsExplodeOverrule As Boolean = True
  Private Const boolSecBarsPropertiesOverrule As Boolean = True

  ''' <summary>
  ''' One shared instance per overrule kind. A field stays Nothing until its Register method runs
  ''' and is never reset in this class, so each Register method runs its body at most once per
  ''' session.
  ''' </summary>
  Private Shared mRebarDrawableOverrule As RebarDrawableOverrule
  Private Shared mRebarOsnapOverrule As RebarOsnapOverrule
  Private Shared mRebarExplodeOverrule As RebarExplodeOverrule
  Private Shared mRebarPropertiesOverrule As RebarPropertiesOverrule
  Private Shared mMarkDrawableOverrule As MarkDrawableOverrule
  Private Shared mMarkExplodeOverrule As MarkExplodeOverrule
  Private Shared mMarkPropertiesOverrule As MarkPropertiesOverrule
  Private Shared mCallDrawableOverrule As CallDrawableOverrule
  Private Shared mCallExplodeOverrule As CallExplodeOverrule
  Private Shared mCallPropertiesOverrule As CallPropertiesOverrule
  Private Shared mSecBarDrawableOverrule As SecBarDrawableOverrule
  Private Shared mSecBarExplodeOverrule As SecBarExplodeOverrule
  Private Shared mSecBarsDrawableOverrule As SecBarsDrawableOverrule
  Private Shared mSecBarsExplodeOverrule As SecBarsExplodeOverrule
  Private Shared mSecBarsPropertiesOverrule As SecBarsPropertiesOverrule


  ''' <summary>
  ''' Installs every overrule except the osnap one, which only RegisterRebarOsnapOverrule adds.
  ''' Calling this again does no harm, because each Register method returns early once its field is
  ''' set.
  ''' </summary>
  Public Shared Sub RegisterAllOverrules(database As Database)

    RegisterRebarDrawableOverrule()
    RegisterRebarExplodeOverrule()
    RegisterRebarPropertiesOverrule()

    RegisterMarkDrawableOverrule()
    RegisterMarkExplodeOverrule()
    RegisterMarkPropertiesOverrule()

    RegisterCallDrawableOverrule()
    RegisterCallExplodeOverrule()
    RegisterCallPropertiesOverrule()

    ' SecBar overrules target DBPoint, while the SecBars ones below target Line like marks and
    ' calls. Single section bars get no properties overrule among these registrations.
    RegisterSecBarDrawableOverrule()
    RegisterSecBarExplodeOverrule()

    RegisterSecBarsDrawableOverrule()
    RegisterSecBarsExplodeOverrule()
    RegisterSecBarsPropertiesOverrule()

    ' Overrule.Overruling is the global switch, and the overrules added above stay inert until it
    ' is True. The check only avoids setting a flag that is already on.
    If Not Autodesk.AutoCAD.Runtime.Overrule.Overruling Then
      Autodesk.AutoCAD.Runtime.Overrule.Overruling = True
    End If

  End Sub


  ''' <summary>
  ''' Every Register method follows the same steps. It returns if the shared field already holds an
  ''' instance; otherwise it creates one, adds it for the target runtime class and then sets its
  ''' xdata filter.
  ''' </summary>
  Protected Friend Shared Sub RegisterRebarDrawableOverrule()
    ' The guard stops a new instance from being added to the same class a second time, which would
    ' leave two copies of the same overrule on it.
    If mRebarDrawableOverrule IsNot Nothing Then
      Exit Sub
    End If
    mRebarDrawableOverrule = New RebarDrawableOverrule()
    ' GetClass maps the managed Polyline type to its runtime class, so the overrule applies to
    ' lightweight polylines. The False argument adds it ahead of overrules already on that class
    ' rather than at the end.
    Autodesk.AutoCAD.Runtime.Overrule.AddOverrule(Autodesk.AutoCAD.Runtime.RXObject.GetClass(GetType(Polyline)), mRebarDrawableOverrule, False)
    ' SetXDataFilter limits the overrule to entities whose xdata includes this registered
    ' application name, so ordinary polylines keep their normal behaviour.
    mRebarDrawableOverrule.SetXDataFilter(XdataAutoRebar.XdataAppNameRebar)
  End Sub

  ''' <summary>
  ''' Registers the same kind of overrule for object snapping on rebar polylines.
  ''' RegisterAllOverrules does not call this method.
  ''' </summary>
  Protected Friend Shared Sub RegisterRebarOsnapOverrule()
    If mRebarOsnapOverrule IsNot Nothing Then
      Exit Sub
    End If
    mRebarOsnapOverrule = New RebarOsnapOverrule()
    Autodesk.AutoCAD.Runtime.Overrule.AddOverrule(Autodesk.AutoCAD.Runtime.RXObject.GetClass(GetType(Polyline)), mRebarOsnapOverrule, False)
    mRebarOsnapOverrule.SetXDataFilter(XdataAutoRebar.XdataAppNameRebar)
  End Sub
  Protected Friend Shared Sub RegisterRebarExplodeOverrule()
    If mRebarExplodeOverrule IsNot Nothing Then
      Exit Sub
    End If
    mRebarExplodeOverrule = New RebarExplodeOverrule()
    Autodesk.AutoCAD.Runtime.Overrule.AddOverrule(Autodesk.AutoCAD.Runtime.RXObject.GetClass(GetType(Polyline)), mRebarExplodeOverrule, False)
    mRebarExplodeOverrule.SetXDataFilter(XdataAutoRebar.XdataAppNameRebar)
  End Sub
  Protected Friend Shared Sub RegisterRebarPropertiesOverrule()
    If mRebarPropertiesOverrule IsNot Nothing Then
      Exit Sub
    End If
    mRebarPropertiesOverrule = New RebarPropertiesOverrule()
    Autodesk.AutoCAD.Runtime.Overrule.AddOverrule(Autodesk.AutoCAD.Runtime.RXObject.GetClass(GetType(Polyline)), mRebarPropertiesOverrule, False)
    mRebarPropertiesOverrule.SetXDataFilter(XdataAutoRebar.XdataAppNameRebar)
  End Sub


  ''' <summary>
  ''' The mark, call and section-bars overrules all target Line. Each gets a different application
  ''' name, so a line is handled by the set whose name appears in its xdata.
  ''' </summary>
  Protected Friend Shared Sub RegisterMarkDrawableOverrule()
    If mMarkDrawableOverrule IsNot Nothing Then
      Exit Sub
    End If
    mMarkDrawableOverrule = New MarkDrawableOverrule()
    Autodesk.AutoCAD.Runtime.Overrule.AddOverrule(Autodesk.AutoCAD.Runtime.RXObject.GetClass(GetType(Line)), mMarkDrawableOverrule, False)
    mMarkDrawableOverrule.SetXDataFilter(XdataAutoRebar.XdataAppNameMark)
  End Sub
  Protected Friend Shared Sub RegisterMarkExplodeOverrule()
    If mMarkExplodeOverrule IsNot Nothing Then
      Exit Sub
    End If
    mMarkExplodeOverrule = New MarkExplodeOverrule()
    Autodesk.AutoCAD.Runtime.Overrule.AddOverrule(Autodesk.AutoCAD.Runtime.RXObject.GetClass(GetType(Line)), mMarkExplodeOverrule, False)
    mMarkExplodeOverrule.SetXDataFilter(XdataAutoRebar.XdataAppNameMark)
  End Sub
  Protected Friend Shared Sub RegisterMarkPropertiesOverrule()
    If mMarkPropertiesOverrule IsNot Nothing Then
      Exit Sub
    End If
    mMarkPropertiesOverrule = New MarkPropertiesOverrule()
    Autodesk.AutoCAD.Runtime.Overrule.AddOverrule(Autodesk.AutoCAD.Runtime.RXObject.GetClass(GetType(Line)), mMarkPropertiesOverrule, False)
    mMarkPropertiesOverrule.SetXDataFilter(XdataAutoRebar.XdataAppNameMark)
  End Sub


  ''' <summary>
  ''' The call overrules mirror the mark ones but filter on the call application name.
  ''' </summary>
  Protected Friend Shared Sub RegisterCallDrawableOverrule()
    If mCallDrawableOverrule IsNot Nothing Then
      Exit Sub
    End If
    mCallDrawableOverrule = New CallDrawableOverrule()
    Autodesk.AutoCAD.Runtime.Overrule.AddOverrule(Autodesk.AutoCAD.Runtime.RXObject.GetClass(GetType(Line)), mCallDrawableOverrule, False)
    mCallDrawableOverrule.SetXDataFilter(XdataAutoRebar.XdataAppNameCall)
  End Sub
  Protected Friend Shared Sub RegisterCallExplodeOverrule()
    If mCallExplodeOverrule IsNot Nothing Then
      Exit Sub
    End If
    mCallExplodeOverrule = New CallExplodeOverrule()
    Autodesk.AutoCAD.Runtime.Overrule.AddOverrule(Autodesk.AutoCAD.Runtime.RXObject.GetClass(GetType(Line)), mCallExplodeOverrule, False)
    mCallExplodeOverrule.SetXDataFilter(XdataAutoRebar.XdataAppNameCall)
  End Sub
  Protected Friend Shared Sub RegisterCallPropertiesOverrule()
    If mCallPropertiesOverrule IsNot Nothing Then
      Exit Sub
    End If
    mCallPropertiesOverrule = New CallPropertiesOverrule()
    Autodesk.AutoCAD.Runtime.Overrule.AddOverrule(Autodesk.AutoCAD.Runtime.RXObject.GetClass(GetType(Line)), mCallPropertiesOverrule, False)
    mCallPropertiesOverrule.SetXDataFilter(XdataAutoRebar.XdataAppNameCall)
  End Sub

  ''' <summary>
  ''' Single section bars are DBPoint entities, so these two overrules hook the point class with the
  ''' section-bar application name.
  ''' </summary>
  Protected Friend Shared Sub RegisterSecBarDrawableOverrule()
    If mSecBarDrawableOverrule IsNot Nothing Then
      Exit Sub
    End If
    mSecBarDrawableOverrule = New SecBarDrawableOverrule()
    Autodesk.AutoCAD.Runtime.Overrule.AddOverrule(Autodesk.AutoCAD.Runtime.RXObject.GetClass(GetType(DBPoint)), mSecBarDrawableOverrule, False)
    mSecBarDrawableOverrule.SetXDataFilter(XdataAutoRebar.XdataAppNameSecBar)
  End Sub
  Protected Friend Shared Sub RegisterSecBarExplodeOverrule()
    If mSecBarExplodeOverrule IsNot Nothing Then
      Exit Sub
    End If
    mSecBarExplodeOverrule = New SecBarExplodeOverrule()
    Autodesk.AutoCAD.Runtime.Overrule.AddOverrule(Autodesk.AutoCAD.Runtime.RXObject.GetClass(GetType(DBPoint)), mSecBarExplodeOverrule, False)
    mSecBarExplodeOverrule.SetXDataFilter(XdataAutoRebar.XdataAppNameSecBar)
  End Sub
  ''' <summary>
  ''' Groups of section bars are Line entities with their own application name, separate from marks
  ''' and calls.
  ''' </summary>
  Protected Friend Shared Sub RegisterSecBarsDrawableOverrule()
    If mSecBarsDrawableOverrule IsNot Nothing Then
      Exit Sub
    End If
    mSecBarsDrawableOverrule = New SecBarsDrawableOverrule()
    Autodesk.AutoCAD.Runtime.Overrule.AddOverrule(Autodesk.AutoCAD.Runtime.RXObject.GetClass(GetType(Line)), mSecBarsDrawableOverrule, False)
    mSecBarsDrawableOverrule.SetXDataFilter(XdataAutoRebar.XdataAppNameSecBars)
  End Sub
  Protected Friend Shared Sub RegisterSecBarsExplodeOverrule()
    If mSecBarsExplodeOverrule IsNot Nothing Then
      Exit Sub
    End If
    mSecBarsExplodeOverrule = New SecBarsExplodeOverrule()
    Autodesk.AutoCAD.Runtime.Overrule.AddOverrule(Autodesk.AutoCAD.Runtime.RXObject.GetClass(GetType(Line)), mSecBarsExplodeOverrule, False)
    mSecBarsExplodeOverrule.SetXDataFilter(XdataAutoRebar.XdataAppNameSecBars)
  End Sub
  Protected Friend Shared Sub RegisterSecBarsPropertiesOverrule()
    If mSecBarsPropertiesOverrule IsNot Nothing Then
      Exit Sub
    End If
    mSecBarsPropertiesOverrule = New SecBarsPropertiesOverrule()
    Autodesk.AutoCAD.Runtime.Overrule.AddOverrule(Autodesk.AutoCAD.Runtime.RXObject.GetClass(GetType(Line)), mSecBarsPropertiesOverrule, False)
    mSecBarsPropertiesOverrule.SetXDataFilter(XdataAutoRebar.XdataAppNameSecBars)
  End Sub
End Class
