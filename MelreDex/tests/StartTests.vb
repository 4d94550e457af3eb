''' <summary>Zadanie: start i logowanie (README: okno połączenia, użytkownik GT, okno główne z listą).</summary>
<Collection("Program")>
Public Class StartTests
    Private ReadOnly P As ProgramFixture

    Public Sub New(p As ProgramFixture)
        Me.P = p
    End Sub

    <Fact>
    Public Sub LogowanieOtwieraOknoZDokumentami()
        Assert.Equal("Zalogowano", P.Okno.lb_status.Text)
        Assert.EndsWith(" - Firma Demo Sp. z o.o.", P.Okno.Text)
        Assert.True(Form1.DtDok.Rows.Count > 0)
        Assert.Equal(Form1.DtDok.Rows.Count, P.Siatka.Rows.Count)
        Assert.Equal("Ilość dokumentów: " & Form1.DtDok.Rows.Count.ToString("### ### ### ### ##0"), P.Okno.lb_IloscDok.Text)
    End Sub
End Class
