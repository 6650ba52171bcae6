' Holds the shared settings and data shapes for a live cricket scoring program. It defines enums
' for run mode, innings, countries, refresh units and match type, and plain structures that carry
' scorecard, innings, toss, result and umpire data, mostly as strings. The shared fields build the
' SQLite connection string once, when the class is first used, from dbName, dbPassword and the
' folder that ConfigDBPath creates. DBase opens its shared connection with that string. Shared
' field initializers run in the order they are declared, so any value a later initializer reads
' must be declared above it.
Imports System.Collections.ObjectModel

Public Class DBDec
    ''' <summary>
    ''' Chooses between live sources and the local offline pages below. pubMain_Mode is ReadOnly, so
    ''' the mode is fixed once the class initializes.
    ''' </summary>
    Public Enum SoftwareMode
        Online
        Offline
    End Enum

    ''' <summary>
    ''' Innings01 has the underlying value 0, so each member's numeric value is one less than its
    ''' innings number. For example, Innings03 is 2.
    ''' </summary>
    Public Enum enumInningsType
        Innings01
        Innings02
        Innings03
        Innings04
    End Enum

    ''' <summary>
    ''' Underscores stand in for spaces and separators in the names. Values count up from
    ''' Afghanistan = 0 in the order listed, so inserting a member changes the number of every
    ''' member after it.
    ''' </summary>
    Public Enum enumCountry
        Afghanistan
        Albania
        Algeria
        Andorra
        Angola
        Antigua_and_Deps
        Argentina
        Armenia
        Australia
        Austria
        Azerbaijan
        Bahamas
        Bahrain
        Bangladesh
        Barbados
        Belarus
        Belgium
        Belize
        Benin
        Bhutan
        Bolivia
        Bosnia_Herzegovina
        Botswana
        Brazil
        Brunei
        Bulgaria
        Burkina
        Burundi
        Cambodia
        Cameroon
        Canada
        Cape_Verde
        Central_African_Rep
        Chad
        Chile
        China
        Colombia
        Comoros
        Congo
        Congo_Democratic_Rep
        Costa_Rica
        Croatia
        Cuba
        Cyprus
        Czech_Republic
        Denmark
        Djibouti
        Dominica
        Dominican_Republic
        East_Timor
        Ecuador
        Egypt
        El_Salvador
        Equatorial_Guinea
        Eritrea
        Estonia
        Ethiopia
        Fiji
        Finland
        France
        Gabon
        Gambia
        Georgia
        Germany
        Ghana
        Greece
        Grenada
        Guatemala
        Guinea
        Guinea_Bissau
        Guyana
        Haiti
        Honduras
        Hungary
        Iceland
        India
        Indonesia
        Iran
        Iraq
        Ireland_Republic
        Israel
        Italy
        Ivory_Coast
        Jamaica
        Japan
        Jordan
        Kazakhstan
        Kenya
        Kiribati
        Korea_North
        Korea_South
        Kosovo
        Kuwait
        Kyrgyzstan
        Laos
        Latvia
        Lebanon
        Lesotho
        Liberia
        Libya
        Liechtenstein
        Lithuania
        Luxembourg
        Macedonia
        Madagascar
        Malawi
        Malaysia
        Maldives
        Mali
        Malta
        Marshall_Islands
        Mauritania
        Mauritius
        Mexico
        Micronesia
        Moldova
        Monaco
        Mongolia
        Montenegro
        Morocco
        Mozambique
        Myanmar
        Namibia
        Nauru
        Nepal
        Netherlands
        New_Zealand
        Nicaragua
        Niger
        Nigeria
        Norway
        Oman
        Pakistan
        Palau
        Panama
        Papua_New_Guinea
        Paraguay
        Peru
        Philippines
        Poland
        Portugal
        Qatar
        Romania
        Russian_Federation
        Rwanda
        St_Kitts_and_Nevis
        St_Lucia
        Saint_Vincent_and_the_Grenadines
        Samoa
        San_Marino
        Sao_Tome_and_Principe
        Saudi_Arabia
        Senegal
        Serbia
        Seychelles
        Sierra_Leone
        Singapore
        Slovakia
        Slovenia
        Solomon_Islands
        Somalia
        South_Africa
        Spain
        Sri_Lanka
        Sudan
        Suriname
        Swaziland
        Sweden
        Switzerland
        Syria
        Taiwan
        Tajikistan
        Tanzania
        Thailand
        Togo
        Tonga
        Trinidad_and_Tobago
        Tunisia
        Turkey
        Turkmenistan
        Tuvalu
        Uganda
        Ukraine
        United_Arab_Emirates
        United_Kingdom
        United_States
        Uruguay
        Uzbekistan
        Vanuatu
        Vatican_City
        Venezuela
        Vietnam
        Yemen
        Zambia
        Zimbabwe
    End Enum

    ''' <summary>
    ''' Values run from manual = 0 to Custom = 5. Only seconds, minutes and hours name a time unit;
    ''' the other three name ways of updating.
    ''' </summary>
    Public Enum enumUpdateDurationType
        manual
        seconds
        minutes
        hours
        Automatic
        Custom
    End Enum

    ''' <summary>
    ''' In a Structure, fields declared with Dim are Public. The dates are real Date values, while
    ''' most other structures here keep numbers and times as text.
    ''' </summary>
    Public Structure LiveMatchHeader
        Dim seriesName As String
        Dim team1 As String
        Dim team2 As String
        Dim startDate As Date
        Dim endDate As Date
        Dim matchType As enum_MatchType
        Dim scorecardUrl As String
        Dim commentaryUrl As String
        Dim squadUrl As String
        Dim highlightsUrl As String

        Dim graphUrl As String
        Dim seriesStatsUrl As String
    End Structure

    ''' <summary>
    ''' OneDay is 0, so a new LiveMatchHeader whose matchType is never set reads as OneDay, not
    ''' Unknown. Unknown is 3 and LimitedOvers is 4.
    ''' </summary>
    Public Enum enum_MatchType
        OneDay
        Test
        T20
        Unknown
        LimitedOvers
    End Enum

    ''' <summary>
    ''' Holds only the file name. It is joined to the folder from ConfigDBPath and must stay above
    ''' dbConnString.
    ''' </summary>
    Public Shared dbName As String = "livecricket.db"
    ''' <summary>
    ''' Holds the password alone, without the connection-string keys that dbConnString wraps around
    ''' it. Like dbName, it must stay above dbConnString.
    ''' </summary>
    Public Shared dbPassword As String = "YOUR_DB_PASSWORD"
    ''' <summary>
    ''' Evaluated once, at type initialization. The result has the form "Data Source =
    ''' &lt;AppData&gt;\bolt\livecricket.db;Version=3;Password=&lt;dbPassword&gt;;". Changing dbName
    ''' or dbPassword afterwards does not rebuild it.
    ''' </summary>
    Public Shared dbConnString As String = "Data Source = " + ConfigDBPath() + "\" + dbName + ";Version=3;Password=" + dbPassword + ";"

    ''' <summary>
    ''' Returns the folder under the user's application data that holds the DB, creating it if needed.
    ''' </summary>
    ''' <returns>string</returns>
    ''' <remarks></remarks>
    Private Shared Function ConfigDBPath() As String
        ' Runs inside the shared initialization of dbConnString. If the folder cannot be created,
        ' the exception surfaces as a TypeInitializationException on the first use of any DBDec
        ' shared member.
        If Not My.Computer.FileSystem.DirectoryExists((Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\bolt")) Then
            My.Computer.FileSystem.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\bolt")
        End If

        ' The path has no trailing backslash, which is why dbConnString adds "\" before dbName.
        Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\bolt"
    End Function

    'Coverage URL's
    Public Shared liveCoverageURL As String = "http://www.cricketcoverage.example/stories/2005/cup/010520051300.shtml"
    Public Shared site_mainEmail As String = "support@scoreapp.example"
    Public Shared site_URL As String = "http://www.scoreapp.example"
    Public Shared site_URLBlog As String = "http://blog.scoreapp.example"
    Public Shared site_URLBlogContact As String = "http://blog.scoreapp.example/contact-us/"
    Public Shared updateXMLURL As String = "http://www.scoreapp.example/update/updateInfo.xml"
    Public Shared updateZipParam As String = "http://www.scoreapp.example/update/bolt.zip"


    ''''OFFLINE PURPOSES  ''''''
    'online or offline?
    Public Shared ReadOnly pubMain_Mode As SoftwareMode = SoftwareMode.Online
    'Just the domain.
    Private Shared pubMain_OfflineURL As String = "http://localhost"
    'Individual pages.
    Public Shared ReadOnly pubMain_OfflineMatchURL As String = pubMain_OfflineURL + "/offline.htm"
    ''' <summary>
    ''' All three offline pages resolve to the same offline.htm. They can read pubMain_OfflineURL
    ''' because it is declared, and so initialized, above them.
    ''' </summary>
    Public Shared ReadOnly pubMain_OfflineCommURL As String = pubMain_OfflineURL + "/offline.htm"
    Public Shared ReadOnly pubMain_OfflineSCURL As String = pubMain_OfflineURL + "/offline.htm"


    ' <wickets>
    '		<fowplayerid>34</fowplayerid>
    ' 		<fowwicket>88</fowwicket>
    '		<fowruns>346</fowruns>
    '		<fowovers>45.2</fowovers>
    '		<fowfromplayerid>40</fowfromplayerid>
    ' </wickets>
    Public Structure type_wickets
        ''' <summary>
        ''' Fills from the fall-of-wicket XML above: playerid from fowplayerid, nbr from fowwicket,
        ''' runs from fowruns and overs from fowovers. Overs such as "45.2" mean 45 overs and 2
        ''' balls, not a decimal, so they are kept as text.
        ''' </summary>
        Public playerid As String
        Public nbr As String
        Public runs As String
        Public overs As String
        Public batsman As String
    End Structure

    ' 	<scorecard>
    '		<currentinnings>2</currentinnings>
    '		<currentteam>Pakistan</currentteam>
    '		<currentteamruns>67</currentteamruns>
    '		<currentteamwickets>1</currentteamwickets>
    '		<currentteamovers>12.3</currentteamovers>
    '		<batsman1>
    '			<playerid>9</playerid>
    '			<name>SULEE, Fazlullah</name>
    '			<runs>11</runs>
    '			<balls>38</balls>
    '			<fours>3</fours>
    '			<sixes>0</sixes>
    '		</batsman1>
    '		<batsman2>
    '			<playerid>10</playerid>
    '			<name>RASOOL, Sofi</name>
    '			<runs>1</runs>
    '			<balls>6</balls>
    '			<fours>1</fours>
    '			<sixes>1</sixes>
    '		</batsman2>
    '		<bowler1>
    '			<playerid>20</playerid>
    '			<name>SULTANI, Farid Ahmad</name>
    '			<overs>2.3</overs>
    '			<maidens>0</maidens>
    '			<runs>11</runs>
    '			<wickets>1</wickets>
    '		</bowler1>
    '		<bowler2>
    '			<playerid>19</playerid>
    '			<name>ALI, Jaibar</name>
    '			<overs>3</overs>
    '			<maidens>0</maidens>
    '			<runs>21</runs>
    '			<wickets>0</wickets>
    '		</bowler2>
    '		<maxovers>50</maxovers>
    '	 	<target>0</target>
    '		<status>Needs 289</status>
    ' </scorecard>
    Public Structure type_batsman
        ''' <summary>
        ''' Read from a batsman1 or batsman2 element of the scorecard XML, where balls_faced takes
        ''' the balls value.
        ''' </summary>
        Public playerid As String
        Public name As String
        Public runs As String
        Public balls_faced As String
        Public fours As String
        Public sixes As String
    End Structure
    Public Structure type_bowler
        Public playerid As String
        Public name As String
        ''' <summary>
        ''' Text in overs.balls form, so "2.3" is 2 overs and 3 balls, 15 deliveries in all.
        ''' </summary>
        Public overs As String
        Public maidens As String
        Public runs As String
        Public wickets As String
    End Structure
    Public Structure type_lastwicket
        Public playerid As String
        Public name As String
        Public runs As String
        Public wicket_nbr As String
    End Structure
    Public Structure type_lastfiveovers
        Public runs As String
        Public wickets As String
        Public fours As String
        Public sixes As String
    End Structure
    ''' <summary>
    ''' Mirrors the scorecard XML: curr_inningsno from currentinnings, bat_teamname from
    ''' currentteam, and bat_teamruns, bat_teamwkts and bat_teamovers from the currentteam totals.
    ''' The nested structures are value types, so copying a type_currentscores also copies both
    ''' batsmen, both bowlers and the extras.
    ''' </summary>
    Public Structure type_currentscores
        Public curr_inningsno As String
        Public bat_teamname As String
        Public bwl_teamname As String
        Public bat_teamruns As String
        Public bat_teamwkts As String
        Public bat_teamovers As String
        Public bat_batsman1 As type_batsman
        Public bat_batsman2 As type_batsman

        Public bwl_bowler1 As type_bowler
        Public bwl_bowler2 As type_bowler
        Public maxovers As String
        ''' <summary>
        ''' Both fields stay text. In the sample, target is 0 while status carries the chase as
        ''' "Needs 289".
        ''' </summary>
        Public target As String
        Public status As String
        Public lastwicket As type_lastwicket
        Public extras As type_extras
        Public lastfiveovers As type_lastfiveovers
        Public curr_runrate As String
    End Structure

    '<batsmanbowling>
    '		<batsmanruns>54</batsmanruns>
    '		<batsmanballs>85</batsmanballs>
    '		<batsmanfours>4</batsmanfours>
    '		<batsmansixes>1</batsmansixes>
    '		<batsmanplayerid>8</batsmanplayerid>
    '		<bowlingplayerid>24</bowlingplayerid>
    '		<bowlingteamnumber>2</bowlingteamnumber>
    '</batsmanbowling>
    '<currentscores>
    '	164:202
    '	46.4
    '</currentscores>
    Public Structure type_extras
        ''' <summary>
        ''' One declaration makes six String fields. total is stored on its own and is not computed
        ''' from the other five.
        ''' </summary>
        Public byes, wides, noballs, legbyes, penalty, total As String
    End Structure
    Public Structure type_Innings
        Public totalruns As String
        Public totalwickets As String
        Public totalovers As String
        Public declared As String
        Public followon As String
        Public BattingTeamName As String
        ''' <summary>
        ''' The three Collection fields are reference types and are Nothing in a new type_Innings,
        ''' so each needs a New Collection before anything is added. Copying the structure copies
        ''' the references, so both copies share the same lists.
        ''' </summary>
        Public BattingTeam As Collection(Of type_BattingSide_player)
        Public FallOfWickets As Collection(Of type_wickets)
        Public extras As type_extras
        Public BowlingTeamName As String
        Public BowlingTeam As Collection(Of type_BowlingSide_player)
    End Structure
    ''' <summary>
    ''' captain and keeper are strings, not Booleans, so whatever marks a captain or keeper has to
    ''' agree on the text used.
    ''' </summary>
    Public Structure type_BattingSide_player
        Public playerid As String
        Public name As String
        Public captain As String
        Public keeper As String
        Public runs As String
        Public balls As String
        Public fours As String
        Public sixes As String
        Public status As String
        Public bowler As String
        Public fielder As String
    End Structure
    Public Structure type_BowlingSide_player
        Public playerid As String
        Public name As String
        Public captain As String
        Public keeper As String
        Public overs As String
        Public maidens As String
        Public runsoff As String
        Public wickets As String
        Public wides As String
        Public noballs As String
    End Structure

    ''' <summary>
    ''' Both the winner and the decision are free text.
    ''' </summary>
    Public Structure type_Toss
        Public winner As String
        Public decision As String
    End Structure


    ''' <summary>
    ''' wonbyruns and wonbywickets are separate text fields. Nothing here enforces that only one of
    ''' them is filled.
    ''' </summary>
    Public Structure type_Result
        Public type As String
        Public winningteam As String
        Public wonbyruns As String
        Public wonbywickets As String
    End Structure

    Public Structure type_Umpire
        Public name As String
        Public country As String
    End Structure

    ''' <summary>
    ''' match_referee reuses type_Umpire, so it carries the same name and country pair as the
    ''' umpires.
    ''' </summary>
    Public Structure type_Umpires
        Public umpire1 As type_Umpire
        Public umpire2 As type_Umpire
        Public third_umpire As type_Umpire
        Public match_referee As type_Umpire
    End Structure

End Class
