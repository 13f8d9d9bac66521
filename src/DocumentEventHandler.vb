Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

''' <summary>
''' Listens to one open document for the add-in, which keeps one handler per document in
''' OpenDocumentsTable. When the document is closed, the handler detaches and leaves the table.
''' </summary>
Public MustInherit Class DocumentEventHandler
    Protected iSwApp As SldWorks
    Protected userAddin As SwAddin
    ''' <summary>
    ''' The document this handler listens to. Each subclass casts it to its own document interface
    ''' in AttachEventHandlers, and the base DetachEventHandlers hands it back to the add-in.
    ''' </summary>
    Protected document As ModelDoc2

    ''' <summary>
    ''' Call this before AttachEventHandlers. The subclasses cast document there, and AddHandler on
    ''' a Nothing source throws a NullReferenceException.
    ''' </summary>
    Public Sub Init(ByVal sw As SldWorks, ByVal addin As SwAddin, ByVal model As ModelDoc2)
        iSwApp = sw
        userAddin = addin
        document = model
    End Sub

    ''' <summary>
    ''' All three subclasses in this file hook their document interface's DestroyNotify2 event to
    ''' OnDestroyNotify2 and return True.
    ''' </summary>
    Public MustOverride Function AttachEventHandlers() As Boolean

    ''' <summary>
    ''' Subclasses remove their handler first, then call this, which takes the document out of the
    ''' add-in's table.
    ''' </summary>
    Public Overridable Function DetachEventHandlers() As Boolean
        userAddin.DetachModelEventHandler(document)
        Return True
    End Function

    ''' <summary>
    ''' Receives the document's DestroyNotify2 event and always answers 0. Only
    ''' swDestroyNotifyDestroy detaches, so a document that is only hidden (swDestroyNotifyHidden)
    ''' keeps its handler and its table entry.
    ''' </summary>
    Protected Function OnDestroyNotify2(ByVal destroyType As Integer) As Integer
        If destroyType = swDestroyNotifyType_e.swDestroyNotifyDestroy Then
            DetachEventHandlers()
        End If
        Return 0
    End Function
End Class

Public Class PartEventHandler
    Inherits DocumentEventHandler
    Dim iPart As PartDoc
    Dim destroyHandler As DPartDocEvents_DestroyNotify2EventHandler

    Public Overrides Function AttachEventHandlers() As Boolean
        ' This is an implicit conversion from ModelDoc2, so a document that does not implement
        ' PartDoc throws InvalidCastException here. This subclass therefore fits parts only.
        iPart = document
        ' Kept in a field so that DetachEventHandlers removes this same delegate.
        destroyHandler = AddressOf OnDestroyNotify2
        AddHandler iPart.DestroyNotify2, destroyHandler
        Return True
    End Function

    Public Overrides Function DetachEventHandlers() As Boolean
        RemoveHandler iPart.DestroyNotify2, destroyHandler
        Return MyBase.DetachEventHandlers()
    End Function
End Class

Public Class AssemblyEventHandler
    Inherits DocumentEventHandler
    Dim iAssembly As AssemblyDoc
    Dim destroyHandler As DAssemblyDocEvents_DestroyNotify2EventHandler

    Public Overrides Function AttachEventHandlers() As Boolean
        ' Same steps as PartEventHandler, on the AssemblyDoc interface; a document that does not
        ' implement it throws InvalidCastException on this cast.
        iAssembly = document
        destroyHandler = AddressOf OnDestroyNotify2
        AddHandler iAssembly.DestroyNotify2, destroyHandler
        Return True
    End Function

    Public Overrides Function DetachEventHandlers() As Boolean
        RemoveHandler iAssembly.DestroyNotify2, destroyHandler
        Return MyBase.DetachEventHandlers()
    End Function
End Class

Public Class DrawingEventHandler
    Inherits DocumentEventHandler
    Dim iDrawing As DrawingDoc
    Dim destroyHandler As DDrawingDocEvents_DestroyNotify2EventHandler

    Public Overrides Function AttachEventHandlers() As Boolean
        ' Same steps as PartEventHandler, on the DrawingDoc interface; a document that does not
        ' implement it throws InvalidCastException on this cast.
        iDrawing = document
        destroyHandler = AddressOf OnDestroyNotify2
        AddHandler iDrawing.DestroyNotify2, destroyHandler
        Return True
    End Function

    Public Overrides Function DetachEventHandlers() As Boolean
        RemoveHandler iDrawing.DestroyNotify2, destroyHandler
        Return MyBase.DetachEventHandlers()
    End Function
End Class
