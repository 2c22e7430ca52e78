''' <summary>
''' Turns text into a lowercase, hyphenated slug. It lowercases first, so capital umlauts are caught
''' too, then spells out German and French accented letters (ü to "ue", é to "e"), deletes a fixed
''' set of punctuation and brackets, and finally turns each space into a hyphen. For example "Über
''' uns!" becomes "ueber-uns". Characters outside these lists pass through unchanged, and a Nothing
''' value throws.
''' </summary>
Public Class UtilityUI

	Public Sub New()
	End Sub

	Public Function ReplaceCharacter(ByVal Value As String) As String
        Value = Value.ToLower
        Value = Value.Replace("ü", "ue")
        Value = Value.Replace("ö", "oe")
        Value = Value.Replace("ä", "ae")
        Value = Value.Replace("è", "e")
        Value = Value.Replace("é", "e")
        Value = Value.Replace("à", "a")
        Value = Value.Replace("ç", "c")
        Value = Value.Replace("û", "u")
        Value = Value.Replace("ê", "e")
        Value = Value.Replace("â", "a")
        Value = Value.Replace("ô", "o")
        Value = Value.Replace("ã", "a")
        Value = Value.Replace("!", "")
        Value = Value.Replace("?", "")
        Value = Value.Replace("'", "")
        Value = Value.Replace("""", "")
        Value = Value.Replace("/", "")
        Value = Value.Replace("\", "")
        Value = Value.Replace("&", "")
        Value = Value.Replace("%", "")
        Value = Value.Replace("*", "")
        Value = Value.Replace("#", "")
        Value = Value.Replace("<", "")
        Value = Value.Replace(">", "")
        Value = Value.Replace(":", "")
        Value = Value.Replace(";", "")
        Value = Value.Replace("(", "")
        Value = Value.Replace(")", "")
        Value = Value.Replace("[", "")
        Value = Value.Replace("]", "")
        Value = Value.Replace("{", "")
        Value = Value.Replace("}", "")
        Value = Value.Replace("+", "")
        Value = Value.Replace("=", "")
        Value = Value.Replace(" ", "-")
        Return Value
	End Function


End Class
