' Maps integer UI command codes to a short hover title (GetHelpText) and a longer hint
' (GetHelpDescription); both methods share the same code numbers, each covers codes 0 to 18, any
' other code gets a generic word, and descriptions may splice in the caller's branding and
' database name.
Option Strict On
Option Explicit On
Imports System.Text
Imports System.Text.RegularExpressions
''Manages the help text shown to the user as hints when they mouse over buttons and menu items
Public Class ClassUiHelpText


	Private helpText As String = ""
	Private descriptionText As String = ""


	'''<summary>Give the user meaningful text related to the button pressed or menu item selected</summary>
	Public Function GetHelpText(ByVal uiCommand As Integer, Optional ByVal branding As String="") As String

		' Select Case matches by value, so cases listed out of numerical order (14 before 11, 17
		' and 18 before 16) behave exactly as if sorted.
		Select Case uiCommand
			Case 0 : Return "Set Filters"
			Case 1 : Return "New database"
			Case 2 : Return "Open database"
			Case 3 : Return "Import data"
			Case 4 : Return "Database Admin"
			Case 5 : Return "Analyse Incidents"
			Case 6 : Return "Analyse Attendance"
			Case 7 : Return "Analyse Utilisation"
			Case 8 : Return "Set up Appliances"
			Case 9 : Return "Set up Callouts"
			Case 10 : Return "Set up Stations"
			Case 14 : Return "Modelling Set up"
			Case 11 : Return "Set up Stored Route Costs"
			Case 12 : Return "Run a Turnout model"
			Case 13 : Return "Predict Station Demand"
			Case 15 : Return "Set up shifts"
			Case 17 : Return "Batch processing"
			Case 18 : Return "Export data"
			Case 16 : Return "To do"
			Case Else : Return "Help"
		End Select

	End Function

	''' <summary>
	''' The codes here must stay in step with GetHelpText so a control's title and its description
	''' refer to the same command.
	''' </summary>
	Public Function GetHelpDescription(ByVal uiCommand As Integer, Optional ByVal branding As String = "", Optional ByVal databaseName As String = "") As String

		Select Case uiCommand
			Case 0 : Return "Set filters to limit data being analysed"
			Case 1 : Return "Create a new " & branding & " database"
			Case 2 : Return "Open an existing " & branding & " database"
			Case 3
				Dim sBuilder As _
				  System.Text.StringBuilder = New System.Text.StringBuilder("Import incident and callout data into ")
				' Chooses the article from the branding's first letter, ignoring case: a branding
				' starting with "e" or "O" gets "an", while one starting with a consonant or
				' digit, or an empty one, gets "a".
				If System.Text.RegularExpressions.Regex.IsMatch(branding, "^[AEIOU].*",
																RegexOptions.IgnoreCase) Then
					sBuilder.Append("an ")
				Else
					sBuilder.Append("a ")
				End If
				sBuilder.Append(branding)
				sBuilder.Append(" database")
				Return sBuilder.ToString

			' Shows the open database's name as the hint, giving empty text when no name was
			' passed.
			Case 4 : If databaseName = "" Then Return "" Else Return databaseName
			Case 5 : Return "Analyse which stations own or respond to incidents"
			Case 6 : Return "Analyse attendance to callouts"
			Case 7 : Return "Analyse utilisation of appliances by day or by station"
			Case 8 : Return "Define Appliance sets for use in modelling"
			Case 9 : Return "Define Callout sets for use in modelling"
			Case 10 : Return "Define Station sets for use in modelling"
			Case 11 : Return "Create and populate s database of route costs for use in modelling"
			Case 14 : Return "Set up data sets for modelling"
			Case 12 : Return "Simulate the turnout of appliances at selected stations to a set of callouts for further analysis"
			Case 13 : Return "Predict at which stations appliances would be best placed to respond to a set of callouts"
			Case 15 : Return "Define Shifts for use in modelling"
			Case 17 : Return "Set up batch processing to run models sequentially"
			Case 18 : Return "Export historic data or turnout model results to Excel"
			Case 16 : Return "To do"
			' Unknown codes yield a placeholder rather than an error, so callers need not check
			' the code first.
			Case Else : Return "Description"
		End Select

	End Function


End Class
