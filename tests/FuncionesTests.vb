Imports System.ComponentModel

Public Class FuncionesTests
    ''' <summary>
    ''' The values are declared out of numeric order, and only Red has a Description.
    ''' </summary>
    Private Enum eColor
        <Description("Rojo")> Red = 2
        Green = 1
    End Enum

    <Fact>
    Public Sub CodificaAndDecodificaRoundTripBothMethods()
        ' The default method gives base64 text, which Decodifica_ turns back.
        Dim aes As String = Funciones.Codifica_("Clave.2026")
        Assert.True(Funciones.IsBase64String(aes))
        Assert.Equal("Clave.2026", Funciones.Decodifica_(aes))
        ' Old method: reversed, then shifted by 121, 122 ...
        Dim old As String = Funciones.Codifica_("ab", True)
        ' "ab" reversed is "ba". Then b (98) plus 121 and a (97) plus 122 both give 219, so the
        ' result is two ChrW(219). Decodifica_ undoes this form too.
        Assert.Equal(New String(ChrW(219), 2), old)
        Assert.Equal("ab", Funciones.Decodifica_(old))
        Assert.Equal("", Funciones.Decodifica_(""))
    End Sub

    <Fact>
    Public Sub IsBase64String()
        Assert.True(Funciones.IsBase64String("QUJD"))
        ' An empty string counts as base64 but Nothing does not. "abc" fails because its length is
        ' not a multiple of 4.
        Assert.True(Funciones.IsBase64String(""))
        Assert.False(Funciones.IsBase64String(Nothing))
        Assert.False(Funciones.IsBase64String("abc"))
        Assert.False(Funciones.IsBase64String("no es base64!"))
    End Sub

    <Fact>
    Public Sub StringLimitCutsByItsThreeMethods()
        ' Limit 5 with a three-character marker leaves two characters to keep. They are kept at
        ' the front, at the end, or one on each side around the marker.
        Assert.Equal("ab...", Funciones.StringLimit("abcdefgh", 5, "..."))
        Assert.Equal("...gh", Funciones.StringLimit("abcdefgh", 5, "...", Funciones.eStringLimitMethod.CutAtStart))
        Assert.Equal("a...h", Funciones.StringLimit("abcdefgh", 5, "...", Funciones.eStringLimitMethod.CutInHalf))
    End Sub

    <Fact>
    Public Sub StringLimitKeepsItsLimits()
        Assert.Null(Funciones.StringLimit(Nothing, 5, "..."))
        Assert.Equal("", Funciones.StringLimit("", 5, "..."))
        Assert.Equal("", Funciones.StringLimit("abc", 0, "..."))
        Assert.Equal("abc", Funciones.StringLimit("abc", 5, "..."))
        ' A Nothing marker just cuts the text to the limit.
        Assert.Equal("abcde", Funciones.StringLimit("abcdefgh", 5, Nothing))
        ' When the limit is shorter than the marker, the marker itself is cut, giving "..".
        Assert.Equal("..", Funciones.StringLimit("abcdefgh", 2, "..."))
    End Sub

    <Fact>
    Public Sub GetEnumDescriptionsFollowValueOrder()
        ' The Description wins, otherwise the name is used. An undefined value such as 3 gives its
        ' number.
        Assert.Equal("Rojo", Funciones.GetEnumDescription(eColor.Red))
        Assert.Equal("Green", Funciones.GetEnumDescription(eColor.Green))
        Assert.Equal("3", Funciones.GetEnumDescription(CType(3, eColor)))
        ' The descriptions are sorted by value, so Green (1) comes before Rojo (2). A non-enum
        ' type or Nothing gives Nothing.
        Assert.Equal({"Green", "Rojo"}, Funciones.GetEnumDescriptions(GetType(eColor)))
        Assert.Null(Funciones.GetEnumDescriptions(GetType(String)))
        Assert.Null(Funciones.GetEnumDescriptions(Nothing))
    End Sub

    <Fact>
    Public Sub PhysicalAddressIsTheFirstEthernetCardByName()
        ' The expected value is rebuilt here: cards sorted by name, the first Ethernet or Wi-Fi
        ' card, or "" when there is none.
        Dim card = Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces().OrderBy(Function(n) n.Name).
            FirstOrDefault(Function(n) n.NetworkInterfaceType = Net.NetworkInformation.NetworkInterfaceType.Ethernet OrElse
                                       n.NetworkInterfaceType = Net.NetworkInformation.NetworkInterfaceType.Wireless80211)
        Assert.Equal(If(card Is Nothing, "", card.GetPhysicalAddress().ToString()), Funciones.PhysicalAddress())
    End Sub
End Class
