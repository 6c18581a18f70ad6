Imports System.Globalization
Imports ExplorerControls

Public Class ResourceTests

    <Fact>
    Public Sub ClickPlaysThroughTheStandIn()
        Sounds.Silent = False
        Sounds.Click()
    End Sub

    <Fact>
    Public Sub ControlStringsComeInEnglishAndGerman()
        ' Culture is shared state that every ControlStrings property reads, so it is saved here
        ' and put back in Finally, even when an assertion fails, to keep later tests from seeing
        ' German strings.
        Dim culture As CultureInfo = Global.ExplorerControls.My.Resources.ControlStrings.Culture
        Try
            ' Each culture switch changes what every following property lookup returns, so the
            ' English checks must run before the switch to German.
            Global.ExplorerControls.My.Resources.ControlStrings.Culture = New CultureInfo("en")
            Assert.Equal("Size", Global.ExplorerControls.My.Resources.ControlStrings.Size)
            Assert.Equal("Error", Global.ExplorerControls.My.Resources.ControlStrings._Error)
            Global.ExplorerControls.My.Resources.ControlStrings.Culture = New CultureInfo("de")
            Assert.Equal("Größe", Global.ExplorerControls.My.Resources.ControlStrings.Size)
            Assert.Equal("Fehler", Global.ExplorerControls.My.Resources.ControlStrings._Error)
        Finally
            Global.ExplorerControls.My.Resources.ControlStrings.Culture = culture
        End Try
    End Sub

End Class
