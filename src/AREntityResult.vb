' Holds a PromptEntityResult together with a registered application name, each behind a plain
' read/write property with no checks or conversion.
Imports Autodesk.AutoCAD.EditorInput

Public Class AREntityResult
  Private mPrompEntityResult As PromptEntityResult
  Private mRegAppName As String

  Public Property PromptEntityResult As PromptEntityResult
    Get
      Return mPrompEntityResult
    End Get
    Set(ByVal value As PromptEntityResult)
      mPrompEntityResult = value
    End Set
  End Property

  Public Property RegAppName As String
    Get
      Return mRegAppName
    End Get
    Set(ByVal value As String)
      mRegAppName = value
    End Set
  End Property
End Class
