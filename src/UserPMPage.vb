Imports SolidWorks.Interop.sldworks

''' <summary>
''' The add-in's property manager page, made by AddPMP. It keeps the application and the add-in
''' that it is given.
''' </summary>
Public Class UserPMPage
    Dim iSwApp As SldWorks
    Dim userAddin As SwAddin

    Public Sub Init(ByVal sw As SldWorks, ByVal addin As SwAddin)
        iSwApp = sw
        userAddin = addin
    End Sub
End Class
