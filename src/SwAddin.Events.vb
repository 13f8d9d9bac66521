Imports SolidWorks.Interop.sldworks

Partial Public Class SwAddin
    ' The handlers are kept, so that DetachSWEvents removes the same delegates that were added.
    Dim activeDocChangeHandler As DSldWorksEvents_ActiveDocChangeNotifyEventHandler
    Dim documentLoadHandler As DSldWorksEvents_DocumentLoadNotify2EventHandler
    Dim fileNewHandler As DSldWorksEvents_FileNewNotify2EventHandler
    Dim activeModelDocChangeHandler As DSldWorksEvents_ActiveModelDocChangeNotifyEventHandler
    Dim fileOpenPostHandler As DSldWorksEvents_FileOpenPostNotifyEventHandler
    Dim brightnessThemeHandler As DSldWorksEvents_InterfaceBrightnessThemeChangeNotifyEventHandler

    ''' <summary>
    ''' Needs iSwApp set beforehand. It builds all six delegates first and then subscribes each one
    ''' to its application event, so the fields hold exactly what DetachSWEvents must remove.
    ''' </summary>
    Sub AttachSWEvents()
        ' AddressOf binds each delegate to this SwAddin instance, so the application object keeps
        ' the add-in reachable until DetachSWEvents runs.
        activeDocChangeHandler = AddressOf SldWorks_ActiveDocChangeNotify
        documentLoadHandler = AddressOf SldWorks_DocumentLoadNotify2
        fileNewHandler = AddressOf SldWorks_FileNewNotify2
        activeModelDocChangeHandler = AddressOf SldWorks_ActiveModelDocChangeNotify
        fileOpenPostHandler = AddressOf SldWorks_FileOpenPostNotify
        brightnessThemeHandler = AddressOf SldWorks_InterfaceBrightnessChangeThemeNotify
        AddHandler iSwApp.ActiveDocChangeNotify, activeDocChangeHandler
        AddHandler iSwApp.DocumentLoadNotify2, documentLoadHandler
        AddHandler iSwApp.FileNewNotify2, fileNewHandler
        AddHandler iSwApp.ActiveModelDocChangeNotify, activeModelDocChangeHandler
        AddHandler iSwApp.FileOpenPostNotify, fileOpenPostHandler
        AddHandler iSwApp.InterfaceBrightnessThemeChangeNotify, brightnessThemeHandler
    End Sub

    ''' <summary>
    ''' Undoes AttachSWEvents by reading the same six delegate fields. It must therefore run after
    ''' AttachSWEvents, while iSwApp still refers to the application that the handlers were added
    ''' to.
    ''' </summary>
    Sub DetachSWEvents()
        RemoveHandler iSwApp.ActiveDocChangeNotify, activeDocChangeHandler
        RemoveHandler iSwApp.DocumentLoadNotify2, documentLoadHandler
        RemoveHandler iSwApp.FileNewNotify2, fileNewHandler
        RemoveHandler iSwApp.ActiveModelDocChangeNotify, activeModelDocChangeHandler
        RemoveHandler iSwApp.FileOpenPostNotify, fileOpenPostHandler
        RemoveHandler iSwApp.InterfaceBrightnessThemeChangeNotify, brightnessThemeHandler
    End Sub
End Class
