Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Imports valdeNia.BabelFiles.FileType
Imports valdeNia.BabelFiles.Bank
Imports valdeNia.BabelFiles.MatchType
Imports System.Data.SqlClient

''' <summary>
''' Partial module for Utility functions
''' </summary>
''' <remarks></remarks>
Partial Module bb_utils

	''' <summary>
	''' Return the intended text for specific valuta code, depending on country
	''' Beware that harmonizing the code list between country is not currently done
	''' </summary>
	''' <param name="sCode">Code shown by bank in Eg OCR field of Text</param>
	''' <param name="sCountryCode">Country Code in which bank resides</param>
	''' <returns>Intended text for the specific code</returns>
	''' <remarks></remarks>
	Public Function ValutaRegistreringsTekst(ByVal sCode As String, ByVal sCountryCode As String) As String

		' This default is returned for unknown Norwegian codes and for any country other than
		' NO or SE.
		Dim sRegTxt As String = ""

		' Option Compare Text makes this test and the Select Case matches case-insensitive, so
		' "no" or "Se" also match. Spaces are not trimmed, so " 14" or "014" finds no Case.
		If sCountryCode = "NO" Then
			Select Case sCode
				Case "14" 'VKVA = Varekjøp og varesalg.
					sRegTxt = "Kjøp/salg av varer"
				Case "26" 'TJLE = Tjenester leie.
					sRegTxt = "Leie"
				Case "29" 'TJAN =Andre tjenester.
					sRegTxt = "Annet kjøp/salg av tjenester"
				Case "31" 'KKRE = Kapitalkontoen. Kredittrenter.
					sRegTxt = "Renter"
				Case "35" 'KKUT = Kapitalkontoen. Utbytte mm.
					sRegTxt = "Utbytte.Omfatter utbytte på all eier-/egenkapital. Omfatter også driftstilskudd til utenlandske konsernselskaper"
				Case "38" 'KKAN =Kapitalkontoen. Andre stønadsoverføringer.
					sRegTxt = "Annen kapitalavkastning"
				Case "41" 'KEKS = Kapitalkontoen. Egen kapitalinv. Fast eiendom mm.
					sRegTxt = "Kjøp/salg av fast eiendom og aktiverte rettigheter i utlandet"
				Case "43" 'KEDA = Kapitalkontoen. Egen investering. Aksjer og an. verdipapirer i.a. verdipapirfond.
					sRegTxt = "Direkteinvestering i aksjer mm."
				Case "45" 'KEDR = Kapitalkontoen. Egen kapitalinv. Driftsfinls. herunder utl. konsernintern utlån
					sRegTxt = "Direkteinvestering i annen kapital"
				Case "51" 'KUAA = Kapitalkontoen. Utenlandsinvesteringer. Aksjer. Verdipapirfondsandeler.
					sRegTxt = "Porteføljeinvestering i aksjer og verdipapirfondsandeler"
				Case "52" 'KUOB = Kapitalkontoen. Utenlandsinvesteringer. Obligasjoner og sertifikater.
					sRegTxt = "Porteføljeinvestering i obligasjoner og sertifikater"
				Case "53" 'KUFI = Kapitalkontoen. Utenlandsinvesteringer. Finansielle derivater.
					sRegTxt = "Porteføljeinvestering i derivater"
				Case "71" 'KDLP = Kapitalkontoen. Diverse. Livsforsikring og pensjonsforsikring.
					sRegTxt = "Livsforsikring/pensjon"
				Case "79" 'KDAN = Kapitalkontoen. Diverse. Andre finansinvesteringer.
					sRegTxt = "Andre finansinvesteringer"
				Case "81" 'KDLO = Kapitalkontoen. Diverse. Lønnsbetalinger. Trygdeoverføringer.
					sRegTxt = "Lønn"
				Case "82" 'KDAV = Kapitalkontoen. Diverse. Arv, gaver mm.
					sRegTxt = "Arv, gave med mere"
			End Select
		ElseIf sCountryCode = "SE" Then
			' Select Case takes the first matching Case, so for codes listed twice (473, 701,
			' 723, 801, 803, 831, 833, 881, 883, 900, 902, 910, 912) only the earlier text is
			' ever returned. To change the text for one of these codes, edit the first
			' occurrence.
			Select Case sCode
				Case "101" ' Varuexport/import 
					' Most Swedish texts end with a trailing space, but those for 902 (first
					' entry), 940 and the fallback do not. Callers comparing the result
					' exactly must allow for this.
					sRegTxt = "Varuexport/import "
				Case "122" ' Vara som ej passerat sv gräns, köp av varor i utlandet i avsikt att vidareförsälja dessa.
					sRegTxt = "Vara som ej passerat sv gräns, köp av varor i utlandet i avsikt att vidareförsälja dessa. "
				Case "473" ' Provision vid varuförmedling  
					sRegTxt = "Provision vid varuförmedling "
				Case "701" ' Finansiell leasing (varuexport)
					sRegTxt = "Finansiell leasing "
				Case "401" '  Operationell leasing  
					sRegTxt = "Operationell leasing "
				Case "130" ' Importfrakt 
					sRegTxt = "Importfrakt "
				Case "131" ' Exportfrakt  
					sRegTxt = "Exportfrakt "
				Case "140" ' Fartygsfrakt  
					sRegTxt = "Fartygsfrakt "
				Case "141" ' Flygfrakt  
					sRegTxt = "Flygfrakt "
				Case "142" ' Järnvägsfrakt  
					sRegTxt = "Järnvägsfrakt "
				Case "143" ' Vägfrakt  
					sRegTxt = "Vägfrakt "
				Case "150" ' Övriga transportmedel  
					sRegTxt = "Övriga transportmedel "
				Case "160" ' Fartyg    
					sRegTxt = "Fartyg "
				Case "161" ' Flygplan  
					sRegTxt = "Flygplan "
				Case "162" ' Landfordon   
					sRegTxt = "Landfordon "
				Case "163" ' Bunkring och proviantering  
					sRegTxt = "Bunkring och proviantering "
				Case "173" ' Lagrings-, speditions- och transiteringskostnader mm  
					sRegTxt = "Lagrings-, speditions- och transiteringskostnader mm "
				Case "200" ' Båt 
					sRegTxt = "Båt "
				Case "201" ' Flyg Linjefart, charter  
					sRegTxt = "Flyg "
				Case "202" ' Tåg och buss  
					sRegTxt = "Tåg och buss "
				Case "221" 'Kontokortsbetalningar och reseutgifter för reseföretag mm 
					sRegTxt = "Kontokortsbetalningar "
				Case "223" ' Övriga reseutgifter   
					sRegTxt = "Övriga reseutgifter "
				Case "300" ' Fraktförsäkring vid varuimport/export    
					sRegTxt = "Fraktförsäkring vid varuimport/export "
				Case "301" ' Övrigt fraktförsäkring  
					sRegTxt = "Övrigt fraktförsäkring "
				Case "302" ' Liv- och pensionsförsäkring
					sRegTxt = "Liv- och pensionsförsäkring "
				Case "303" ' Övrig direktförsäkring    
					sRegTxt = "Övrig direktförsäkring "
				Case "310" '  Återförsäkring   
					sRegTxt = "Återförsäkring "
				Case "321" ' Tjänster i samband med försäkringar  
					sRegTxt = "Tjänster i samband med försäkringar "
				Case "331" ' Andra finansiella förmedlingstjänster   
					sRegTxt = "Andra finansiella förmedlingstjänster "
				Case "402" ' Postbefordran, kurirtjänster   
					sRegTxt = "Postbefordran, kurirtjänster "
				Case "403" ' Telekommunikation, överföring via tele-,datanät och satellit inkl radio och TV-sändning  
					sRegTxt = "Telekommunikation, överföring via tele-,datanät och satellit inkl radio och TV-sändning "
				Case "410" ' Datatjänster   
					sRegTxt = "Datatjänster "
				Case "411" ' Informationstjänster     
					sRegTxt = "Informationstjänster "
				Case "412" ' I utlandet   
					sRegTxt = "I utlandet "
				Case "413" ' I Sverige   
					sRegTxt = "I Sverige "
				Case "423" ' Ersättning/royalty i samband med upplåtelse av rättigheter  
					sRegTxt = "Ersättning/royalty i samband med upplåtelse av rättigheter "
				Case "723" ' Överlåtelse – köp/försäljning – av rättigheter  
					sRegTxt = "Överlåtelse – köp/försäljning – av rättigheter "
				Case "470" ' Löner och ersättning till egna anställda   
					sRegTxt = "Löner och ersättning till egna anställda "
				Case "430" ' Juridiska tjänster   
					sRegTxt = "Juridiska tjänster "
				Case "431" ' Bokföring, revision, administration  
					sRegTxt = "Bokföring, revision, administration "
				Case "440" ' Reklam och marknadsundersökning  
					sRegTxt = "Reklam och marknadsundersökning "
				Case "441" ' Forskning och utveckling  
					sRegTxt = "Forskning och utveckling "
				Case "442" ' Arkitekt-, ingenjörs- och andra tekniska tjänster  
					sRegTxt = "Arkitekt-, ingenjörs- och andra tekniska tjänster "
				Case "450" ' Jord- och skogsbruk   
					sRegTxt = "Jord- och skogsbruk "
				Case "451" ' Mineral, olja och gas  
					sRegTxt = "Mineral, olja och gas "
				Case "452" ' Miljötjänster      
					sRegTxt = "Miljötjänster "
				Case "460" ' Produktion av film, ljudinspeln, radio- och TVprogram m.m.   
					sRegTxt = "Produktion av film, ljudinspeln, radio- och TVprogram m.m. "
				Case "461" ' Övrig kultur, rekreation  
					sRegTxt = "Övrig kultur, rekreation "
				Case "462" ' Övriga tjänster     
					sRegTxt = "Övriga tjänster "
				Case "473" ' Provision vid varuförmedling 
					sRegTxt = "Provision vid varuförmedling "
				Case "510" '  U-länder   
					sRegTxt = "U-länder "
				Case "520" ' Europeiska Unionen       
					sRegTxt = "Europeiska Unionen "
				Case "540" ' Övrig intl organisation        
					sRegTxt = "Övrig intl organisation "
				Case "550" ' Arbetsinkomst intjänad utanför hemlandet        
					sRegTxt = "Arbetsinkomst intjänad utanför hemlandet "
				Case "551" ' Emigration/immigration    
					sRegTxt = "Emigration/immigration "
				Case "552" ' Mervärdesskatt    
					sRegTxt = "Mervärdesskatt "
				Case "553" ' Arv    
					sRegTxt = "Arv "
				Case "560" ' Övriga transfereringar      
					sRegTxt = "Övriga transfereringar "
				Case "600" ' Aktier, andelar mm     
					sRegTxt = "Aktier, andelar mm "
				Case "601" ' Lånetransaktion inom koncern   
					sRegTxt = "Lånetransaktion inom koncern "
				Case "801" ' Ränta på lån inom koncern   
					sRegTxt = "Ränta på lån inom koncern "
				Case "900" ' Utdelning till utl ägare      
					sRegTxt = "Utdelning till utl ägare "
				Case "602" ' Aktier, andelar, aktieägartillskott mm.    
					sRegTxt = "Aktier, andelar, aktieägartillskott mm. "
				Case "603" ' Lånetransaktion inom koncern     
					sRegTxt = "Lånetransaktion inom koncern "
				Case "803" ' Ränta på lån inom koncern     
					sRegTxt = "Ränta på lån inom koncern "
				Case "902" ' Utdelning från direktinvesteringsföretag i utlandet    
					sRegTxt = "Utdelning från direktinvesteringsföretag i utlandet"
				Case "620" ' Köp och försäljning     
					sRegTxt = "Köp och försäljning "
				Case "910" ' Utdelning     
					sRegTxt = "Utdelning "
				Case "622" ' Köp och försäljning      
					sRegTxt = "Köp och försäljning "
				Case "912" ' Utdelning     
					sRegTxt = "Utdelning "
				Case "631" ' Köp och försäljning   
					sRegTxt = "Köp och försäljning "
				Case "831" ' Ränta    
					sRegTxt = "Ränta "
				Case "633" ' Köp och försäljning     
					sRegTxt = "Köp och försäljning "
				Case "833" ' Ränta     
					sRegTxt = "Ränta "
				Case "670" ' Optionspremier och marginalbetalningar för finansiella derivat samt realiserade värdet av derivatkontrakt vid lösen/förfall    
					sRegTxt = "Optionspremier och marginalbetalningar för finansiella derivat samt realiserade värdet av derivatkontrakt vid lösen/förfall "
				Case "681" ' Upplåning/amortering      
					sRegTxt = "Upplåning/amortering "
				Case "881" ' Ränta    
					sRegTxt = "Ränta "
				Case "683" ' Upplåning/amortering   
					sRegTxt = "Upplåning/amortering "
				Case "883" ' Ränta   
					sRegTxt = "Ränta "
				Case "701" ' Långtidshyra av kapitalvara     
					sRegTxt = "Långtidshyra av kapitalvara "
				Case "710" ' Bostad i Sverige      
					sRegTxt = "Bostad i Sverige "
				Case "712" ' Bostad i utlandet     
					sRegTxt = "Bostad i utlandet "
				Case "723" ' Patent, licenser, franchising mm        
					sRegTxt = "Patent, licenser, franchising mm "
				Case "751" ' Svenskt företags konto för utländsk mot parts räkning.   
					sRegTxt = "Svenskt företags konto för utländsk mot parts räkning. "
				Case "793" ' Övriga kapitaltransaktioner     
					sRegTxt = "Övriga kapitaltransaktioner "
				Case "801" ' Ränta på lån inom koncernen (direkt investering i Sverige)   
					sRegTxt = "Ränta på lån inom koncernen (direkt investering i Sverige) "
				Case "803" ' Ränta på lån inom koncernen (direkt investering i utlandet)       
					sRegTxt = "Ränta på lån inom koncernen (direkt investering i utlandet) "
				Case "831" ' Ränta på räntebärande värdepapper utgivna av svensk       
					sRegTxt = "Ränta på räntebärande värdepapper utgivna av svensk "
				Case "833" ' Ränta på värdepapper utgivna av utlänning  
					sRegTxt = "Ränta på värdepapper utgivna av utlänning "
				Case "881" ' Ränta på övriga lån från utlandet  
					sRegTxt = "Ränta på övriga lån från utlandet "
				Case "883" ' Ränta på övriga lån till utlandet   
					sRegTxt = "Ränta på övriga lån till utlandet "
				Case "893" ' Övrig ränta   
					sRegTxt = "Övrig ränta "
				Case "900" ' Utdelning till utländsk ägare på direkt investering i Sverige  
					sRegTxt = "Utdelning till utländsk ägare på direkt investering i Sverige "
				Case "902" ' Utdelning från direktinvesteringsföretag i utlandet    
					sRegTxt = "Utdelning från direktinvesteringsföretag i utlandet "
				Case "910" ' Utdelning på svenska aktier        
					sRegTxt = "Utdelning på svenska aktier "
				Case "912" ' Utdelning på utländska aktier       
					sRegTxt = "Utdelning på utländska aktier "
				Case "940"
					sRegTxt = "Växling i utlandet av belopp som först förts ut, och efter växling åter tagits hem Nettning, betalning av nettobelopp efter kvittning"

				' Any unlisted Swedish code, including an empty one, falls back to the goods
				' export/import text. Unlisted Norwegian codes and all other countries return
				' an empty string instead.
				Case Else
					sRegTxt = "Varuexport/import"
			End Select
		Else
			' Not Implemented for any other counties
		End If

		ValutaRegistreringsTekst = sRegTxt

	End Function

	Public Function Visma_AlphaNumString(ByVal sInstring As String, ByVal iNoOfSignsToReturn As Integer) As String

		Dim sAlphaNumString As String = ""
		sAlphaNumString = AlphaEncode(sInstring)
		' PadLeft only lengthens the string and never truncates, so a result wider than
		' iNoOfSignsToReturn comes back at full length. A negative width throws
		' ArgumentOutOfRangeException. For a negative value the zeros go before the sign, e.g.
		' -100 at width 6 gives "000-2S".
		Return sAlphaNumString.PadLeft(iNoOfSignsToReturn, "0"c)

	End Function

	'Encodes a decimal to an alpha-decimal string. (Base 36)
	Private Function AlphaEncode(ByRef Value As String) As String
		' This table must match the one in AlphaDecode, character for character, so that
		' decoding reverses encoding.
		Dim b36Chars() As Char = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ".ToCharArray
		Dim Base As Long = 36

		Dim Temp As String = String.Empty
		' CLng throws InvalidCastException on text that is not numeric. It rounds fractional
		' text to a whole number, with halves going to the even neighbour.
		Dim K As Long = CLng(Value)
		Dim Negative As Boolean = False

		If K < 0 Then
			Negative = True
			' Math.Abs throws OverflowException for Long.MinValue, since its positive value
			' does not fit in a Long.
			K = Math.Abs(K)
		End If

		' Zero needs this branch because the loop below stops at once when K is 0 and would
		' leave Temp empty. Any value 0 to 35 becomes one character.
		If K < Base Then
			Temp = b36Chars(Convert.ToInt32(K))
		Else
			Dim Remain As Long
			Do While K <> 0
				' The remainders give the digits from least to most significant, so each is
				' prepended. Example: 100 = 2*36 + 28, so the result is "2S".
				Remain = K Mod Base
				Temp = b36Chars(Convert.ToInt32(Remain)) & Temp
				K = Convert.ToInt64(Math.Truncate(K / Base))
			Loop
		End If

		' Return the value.
		If Negative = True Then Temp = "-" & Temp
		AlphaEncode = Temp
	End Function

	'Decodes an alpha-decimal to a basic decimal. (Base 36)
	Public Function AlphaDecode(ByVal AlphaDecimal As String) As Long
		Dim Decimal_Renamed As Long = 0
		Dim Negative As Boolean = False
		Dim Characters() As Char = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ".ToCharArray
		Dim Base As Long = 36

		Dim Buffer As String = AlphaDecimal.ToUpper.Trim

		' A minus sign anywhere in the text marks the value as negative. A lone "-" does not,
		' because of the length check.
		If (Buffer.Contains("-")) AndAlso Buffer.Length > 1 Then
			Negative = True
		End If

		If Buffer.IndexOfAny("$,+-".ToCharArray) > -1 Then
			Buffer = CleanValue(AlphaDecimal)
		End If

		' Leading zeros add nothing to the sum, so padded keys decode to the same number, e.g.
		' "00002S" gives 100. An empty string skips the loop and returns 0.
		Buffer = TrimLeadingZeros(Buffer)

		For n As Integer = 0 To Buffer.Length - 1
			Dim Char_Renamed As Char = Convert.ToChar(Buffer.Substring(n, 1))
			' A character not in the table gives an index of -1, which subtracts its place
			' value rather than adding it.
			Dim Value As Integer = Array.IndexOf(Characters, Char_Renamed)
			Dim OOM As Long = Buffer.Length - n - 1
			' Each character is weighted by 36 to the power of its distance from the right
			' end. Example: "2S" gives 2*36 + 28*1 = 100.
			Dim Factor As Long = Convert.ToInt64(Value * Math.Pow(Base, OOM))
			Decimal_Renamed += Factor
		Next

		' The sign is applied only after the whole magnitude has been summed.
		If Negative Then
			Decimal_Renamed *= -1
		End If

		AlphaDecode = Decimal_Renamed
	End Function

	'Removes leading zeros from a string
	Private Function TrimLeadingZeros(ByVal Value As String) As String
		Dim Buffer As String

		Buffer = Value

		' The loop stops at one remaining character, so an all-zero string becomes "0" rather
		' than empty.
		While Buffer.Length > 1 AndAlso Left(Buffer, 1) = "0"
			Buffer = Mid(Buffer, 2)
		End While

		Return Buffer
	End Function
End Module
