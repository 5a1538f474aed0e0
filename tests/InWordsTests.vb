Imports Xunit

Public Class InWordsTests
    <Theory>
    <InlineData(45, "Forty Five Rupees only ")>
    <InlineData(1234, "One Thousand Two Hundred Thirty Four Rupees only ")>
    <InlineData(123456, "One Lakh Twenty Three Thousand Four Hundred Fifty Six Rupees only ")>
    <InlineData(12345678, "One Crore Twenty Three Lakh Forty Five Thousand Six Hundred Seventy Eight Rupees only ")>
    Public Sub GetInWordsNamesUnitsThousandsLakhsAndCrores(ByVal amount As Long, ByVal words As String)
        ' Calls GetInWords on the page class directly, without HTTP; e.g. 123456 is 1 lakh, 23
        ' thousand and 456, and each expected text ends in a space.
        Assert.Equal(words, New Pharmacy_DosPrint().GetInWords(amount))
    End Sub
End Class
