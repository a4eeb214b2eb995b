' Builds, as one string, the HTML script block that loads the Google Maps JavaScript API and draws
' a map with marker pins. SetHeader stores the map settings and writes the opening of a load()
' function: controls, centre, icon definitions, the JavaScript marker-making functions and an
' optional target pin. SetDetails is then called once per record and prepends an addOverlay call
' to one of two pin buffers. It uses GetContents to fill and escape the tab templates and
' GetInfoWindowContents to shape them into a JavaScript value. SetFooter appends both buffers to
' GoogleMapCode and closes the function and the script, so the calls must run header, details,
' then footer.
Imports System
Imports System.Math
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient

Public Class zGoogleMap

  ''' <summary>
  ''' Holds the generated page script; SetHeader starts it afresh and only SetFooter completes it,
  ''' so it is a whole script only after SetFooter has run.
  ''' </summary>
  Public GoogleMapCode As String
  Public RecordCount As Long
  Public TargetPostcode As String
  Public TargetLongitude As Double
  Public TargetLatitude As Double
  Public YourGoogleMapKey As String
  Public ZoomLevel As Long
  Public ShowControls As Boolean
  Public ShowOverViewWindow As Boolean
  Public TypeFilterForTabs As String
  Public ShowTypeControls As Boolean

  ''' <summary>
  ''' Per-record addOverlay lines written by SetDetails, newest first; SetFooter joins them with the
  ''' filtered-out lines placed ahead of the regular ones.
  ''' </summary>
  Public GoogleMapCodePins As String
  Public GoogleMapCodeFilteredOutPins As String

  ''' <summary>
  ''' Copies the settings into the public fields and writes the script opening. The TypeFilter given
  ''' here decides whether the filtered-out icon and its two marker functions are emitted.
  ''' SetDetails must get the same filter, because it calls those functions whenever its own filter
  ''' is non-empty.
  ''' </summary>
  Public Sub SetHeader(ByVal Template As zTemplate, ByVal _RecordCount As Long, ByVal _TargetPostcode As String, ByVal _TargetLongitude As Double, ByVal _TargetLatitude As Double, ByVal _YourGoogleMapKey As String, ByVal _ZoomLevel As Long, ByVal _ShowControls As Boolean, ByVal _ShowOverViewWindow As Boolean, ByVal _ShowTypeControls As Boolean, ByVal _TypeFilterForTabs As String, ByVal TypeFilter As String)
    'Google Map script code
    'this defines the variables
    Dim BaseIconImageSize As String

      RecordCount = _RecordCount
      TargetPostcode = _TargetPostcode
      TargetLongitude = _TargetLongitude
      TargetLatitude = _TargetLatitude
      YourGoogleMapKey = _YourGoogleMapKey
      ZoomLevel = _ZoomLevel
      ShowControls = _ShowControls
      ShowOverViewWindow = _ShowOverViewWindow
      TypeFilterForTabs = _TypeFilterForTabs
      ShowTypeControls = _ShowTypeControls

      BaseIconImageSize = ""

'*******************************************************************************************************************************************
'Add the Google Map API code here to show map
'*******************************************************************************************************************************************
      GoogleMapCode = "<script src=""http://maps.google.com/maps?file=api&amp;v=2&amp;key=" & YourGoogleMapKey & """ type=""text/javascript""></script>" & vbCrLf
      GoogleMapCode = GoogleMapCode & "<script type=""text/javascript"">" & vbCrLf
      GoogleMapCode = GoogleMapCode & "//<![CDATA[" & vbCrLf

      ' These two open braces stay open until SetFooter writes the closing pair, so every pin line
      ' added later runs inside load() and only when the browser check passes.
      GoogleMapCode = GoogleMapCode & "function load() {" & vbCrLf
      GoogleMapCode = GoogleMapCode & "if (GBrowserIsCompatible()) {" & vbCrLf
      GoogleMapCode = GoogleMapCode & "var map = new GMap2(document.getElementById(""map""));" & vbCrLf

      If ShowControls Then
        GoogleMapCode = GoogleMapCode & "map.addControl(new GSmallMapControl());" & vbCrLf
      End If

      If ShowTypeControls Then
        GoogleMapCode = GoogleMapCode & "map.addControl(new GMapTypeControl());" & vbCrLf
      End If

      If ShowOverViewWindow Then
        GoogleMapCode = GoogleMapCode & "map.addControl(new GOverviewMapControl());" & vbCrLf
      End If

      ' InStr gives 0 when NOSCALE occurs nowhere in the flags text, so the scale control is shown
      ' unless the flag is present, and any substring match counts as present.
      If InStr(Template.NTExtraFlags, "NOSCALE") = 0 Then
        GoogleMapCode = GoogleMapCode & "map.addControl(new GScaleControl ());" & vbCrLf
      End If

      ' Invariant culture keeps a dot as the decimal separator, so 51.5 is written as 51.5 and not
      ' as 51,5, which JavaScript would read as two separate arguments.
      GoogleMapCode = GoogleMapCode & "map.setCenter(new GLatLng(" & TargetLatitude.ToString(Globalization.CultureInfo.InvariantCulture) & ", " & TargetLongitude.ToString(Globalization.CultureInfo.InvariantCulture) & "), " & ZoomLevel & "); " & vbCrLf & vbCrLf

      ' The custom base icon, the target icon and the filtered-out icon with its marker functions
      ' are emitted only when an icons folder is set; the folder is used as a URL prefix, e.g.
      ' images/pins gives images/pins/shadicon.png.
      If Template.NTMapIconsLocation <> "" Then

      'this is the code to decribe your custom icons used as map markers
      'create a base icon for all of our markers that specifies the
      'new shadow and icon dimensions
      'we then use this base icon image when creating all our other points on the map
      GoogleMapCode = GoogleMapCode & "// Create our marker icons" & vbCrLf
      GoogleMapCode = GoogleMapCode & "var baseicon = new GIcon();" & vbCrLf
      ' The shadow image and shadow size are written only when NTShowShadowOnPins is non-zero;
      ' otherwise the icon is left with no shadow set.
      If Template.NTShowShadowOnPins <> 0 Then
        GoogleMapCode = GoogleMapCode & "baseicon.shadow = """ & Template.NTMapIconsLocation & "/shadicon.png"";" & vbCrLf
      End If
      GoogleMapCode = GoogleMapCode & "baseicon.iconSize = new GSize(" & ExtractCode(Template.NTIncluded_PinIcon_Details, -1, ",") & ", " & ExtractCode(Template.NTIncluded_PinIcon_Details, -1, ",") & ");" & vbCrLf
      If Template.NTShowShadowOnPins <> 0 Then
        GoogleMapCode = GoogleMapCode & "baseicon.shadowSize = new GSize(" & ExtractCode(Template.NTIncluded_PinIcon_Details, -1, ",") & ", " & ExtractCode(Template.NTIncluded_PinIcon_Details, -1, ",") & ");" & vbCrLf
      Else
        BaseIconImageSize = ExtractCode(Template.NTTarget_PinIcon_Details, -1, ",")
        BaseIconImageSize = ExtractCode(Template.NTTarget_PinIcon_Details, -1, ",")
      End If
      ' Unlike the target and filtered-out icons, the base icon's anchors are fixed pixel offsets
      ' rather than values taken from the template details.
      GoogleMapCode = GoogleMapCode & "baseicon.iconAnchor = new GPoint(6, 20);" & vbCrLf
      GoogleMapCode = GoogleMapCode & "baseicon.infoWindowAnchor = new GPoint(5, 1);" & vbCrLf & vbCrLf

      'now include code to describe the target postcode
      GoogleMapCode = GoogleMapCode & "// Create our Target Postcode marker icons" & vbCrLf
      GoogleMapCode = GoogleMapCode & "var basetargeticon = new GIcon();" & vbCrLf
      If Template.NTShowShadowOnPins <> 0 Then
        GoogleMapCode = GoogleMapCode & "basetargeticon.shadow = """ & Template.NTMapIconsLocation & "/shadicontarget.png"";" & vbCrLf
      End If
      GoogleMapCode = GoogleMapCode & "basetargeticon.iconSize = new GSize(" & ExtractCode(Template.NTTarget_PinIcon_Details, -1, ",") & ", " & ExtractCode(Template.NTTarget_PinIcon_Details, -1, ",") & ");" & vbCrLf
      If Template.NTShowShadowOnPins <> 0 Then
        GoogleMapCode = GoogleMapCode & "basetargeticon.shadowSize = new GSize(" & ExtractCode(Template.NTTarget_PinIcon_Details, -1, ",") & ", " & ExtractCode(Template.NTTarget_PinIcon_Details, -1, ",") & ");" & vbCrLf
      Else
        BaseIconImageSize = ExtractCode(Template.NTTarget_PinIcon_Details, -1, ",")
        BaseIconImageSize = ExtractCode(Template.NTTarget_PinIcon_Details, -1, ",")
      End If
      GoogleMapCode = GoogleMapCode & "basetargeticon.iconAnchor = new GPoint(" & ExtractCode(Template.NTTarget_PinIcon_Details, -1, ",") & ", " & ExtractCode(Template.NTTarget_PinIcon_Details, -1, ",") & ");" & vbCrLf
      GoogleMapCode = GoogleMapCode & "basetargeticon.infoWindowAnchor = new GPoint(" & ExtractCode(Template.NTTarget_PinIcon_Details, -1, ",") & ", " & ExtractCode(Template.NTTarget_PinIcon_Details, -1, ",") & ");" & vbCrLf & vbCrLf

      ' The filtered-out icon and its marker functions exist only for a filtered map, matching
      ' SetDetails, which sends records to them only when its TypeFilter is non-empty.
      If TypeFilter <> "" Then
        GoogleMapCode = GoogleMapCode & "// Create our Filtered out marker icons" & vbCrLf
        GoogleMapCode = GoogleMapCode & "var filouticon = new GIcon();" & vbCrLf
        If Template.NTShowShadowOnPins <> 0 Then
          GoogleMapCode = GoogleMapCode & "filouticon.shadow = """ & Template.NTMapIconsLocation & "/shadiconfilterout.png"";" & vbCrLf
        End If
        GoogleMapCode = GoogleMapCode & "filouticon.iconSize = new GSize(" & ExtractCode(Template.NTFilteredOut_PinIcon_Details, -1, ",") & ", " & ExtractCode(Template.NTFilteredOut_PinIcon_Details, -1, ",") & ");" & vbCrLf
        If Template.NTShowShadowOnPins <> 0 Then
          GoogleMapCode = GoogleMapCode & "filouticon.shadowSize = new GSize(" & ExtractCode(Template.NTFilteredOut_PinIcon_Details, -1, ",") & ", " & ExtractCode(Template.NTFilteredOut_PinIcon_Details, -1, ",") & ");" & vbCrLf
        Else
          BaseIconImageSize = ExtractCode(Template.NTFilteredOut_PinIcon_Details, -1, ",")
          BaseIconImageSize = ExtractCode(Template.NTFilteredOut_PinIcon_Details, -1, ",")
        End If
        GoogleMapCode = GoogleMapCode & "filouticon.iconAnchor = new GPoint(" & ExtractCode(Template.NTFilteredOut_PinIcon_Details, -1, ",") & ", " & ExtractCode(Template.NTFilteredOut_PinIcon_Details, -1, ",") & ");" & vbCrLf
        GoogleMapCode = GoogleMapCode & "filouticon.infoWindowAnchor = new GPoint(" & ExtractCode(Template.NTFilteredOut_PinIcon_Details, -1, ",") & ", " & ExtractCode(Template.NTFilteredOut_PinIcon_Details, -1, ",") & ");" & vbCrLf & vbCrLf


        'define function to create an icon
        'this is used to create icons for the filtered out icons
        GoogleMapCode = GoogleMapCode & "// Creates a marker whose info window displays the letter corresponding" & vbCrLf
        GoogleMapCode = GoogleMapCode & "// to the given index." & vbCrLf
        ' Used for filtered-out records that have details. The click listener is attached only
        ' when the first tab template is set. It opens a plain window when there is no second
        ' template and a tabbed one otherwise, the same test GetInfoWindowContents uses to build
        ' details as a string or as an array of tabs.
        GoogleMapCode = GoogleMapCode & "function createfilteredoutMarker(point, index, iconlocation, details) {" & vbCrLf
        GoogleMapCode = GoogleMapCode & "   // Create a lettered icon for this point using our icon class" & vbCrLf
        GoogleMapCode = GoogleMapCode & "   var icon = new GIcon(filouticon);" & vbCrLf
        ' Inside this block TypeFilter is non-empty, so the image comes from the iconlocation
        ' argument, which SetDetails builds from the record type, e.g. type B gives iconB.png
        ' under the icons folder.
        If Template.NTUseNumberedPins = True Or TypeFilter <> "" Then
          GoogleMapCode = GoogleMapCode & "   icon.image = iconlocation;" & vbCrLf
        Else
          GoogleMapCode = GoogleMapCode & "   icon.image = """ & Template.NTMapIconsLocation & "/icon.png"";" & vbCrLf
        End If
        GoogleMapCode = GoogleMapCode & "   var marker = new GMarker(point, icon);" & vbCrLf
        If Template.NTMapTabTemplate1 <> "" Then
          GoogleMapCode = GoogleMapCode & "   GEvent.addListener(marker, ""click"", function() {" & vbCrLf
          If Template.NTMapTabTemplate2 = "" Then
            GoogleMapCode = GoogleMapCode & "     marker.openInfoWindowHtml(details);" & vbCrLf
          Else
            GoogleMapCode = GoogleMapCode & "     marker.openInfoWindowTabsHtml( details );" & vbCrLf
          End If
          GoogleMapCode = GoogleMapCode & "   });" & vbCrLf
        End If

        GoogleMapCode = GoogleMapCode & "   return marker;" & vbCrLf
        GoogleMapCode = GoogleMapCode & "}" & vbCrLf & vbCrLf

        'define function to create an icon
        'this is used to create icons for the filtered out icons
        GoogleMapCode = GoogleMapCode & "function createfilteredoutMarker2(point, index, iconlocation, details) {" & vbCrLf
        GoogleMapCode = GoogleMapCode & "   // Create a lettered icon for this point using our icon class" & vbCrLf
        GoogleMapCode = GoogleMapCode & "   var icon = new GIcon(filouticon);" & vbCrLf
        If Template.NTUseNumberedPins = True Or TypeFilter <> "" Then
          GoogleMapCode = GoogleMapCode & "   icon.image = iconlocation;" & vbCrLf
        Else
          GoogleMapCode = GoogleMapCode & "   icon.image = """ & Template.NTMapIconsLocation & "/icon.png"";" & vbCrLf
        End If
        GoogleMapCode = GoogleMapCode & "   var marker = new GMarker(point, icon);" & vbCrLf
        GoogleMapCode = GoogleMapCode & "   return marker;" & vbCrLf
        GoogleMapCode = GoogleMapCode & "}" & vbCrLf & vbCrLf
      End If

      End If


      'define function to create an icon
      GoogleMapCode = GoogleMapCode & "// Creates a marker whose info window displays the letter corresponding" & vbCrLf
      GoogleMapCode = GoogleMapCode & "// to the given index." & vbCrLf
      ' Marker factory for every record kept by the filter. With numbered pins or a filter the
      ' image is the iconlocation argument, e.g. Rank 3 gives icon3.png; otherwise every pin shows
      ' icon.png.
      GoogleMapCode = GoogleMapCode & "function createMarker(point, index, iconlocation, details) {" & vbCrLf
      GoogleMapCode = GoogleMapCode & "   // Create a lettered icon for this point using our icon class" & vbCrLf
      ' baseicon and the icon images exist only with an icons location, so without one the pins
      ' keep the API's default icon.
      GoogleMapCode = GoogleMapCode & "   var icon = new GIcon(" & If(Template.NTMapIconsLocation <> "", "baseicon", "G_DEFAULT_ICON") & ");" & vbCrLf
      If Template.NTMapIconsLocation = "" Then
      ElseIf Template.NTUseNumberedPins = True Or TypeFilter <> "" Then
        GoogleMapCode = GoogleMapCode & "   icon.image = iconlocation;" & vbCrLf
      Else
        GoogleMapCode = GoogleMapCode & "   icon.image = """ & Template.NTMapIconsLocation & "/icon.png"";" & vbCrLf
      End If
      GoogleMapCode = GoogleMapCode & "   var marker = new GMarker(point, icon);" & vbCrLf
      ' Chooses the info window kind the same way as createfilteredoutMarker, so the details
      ' argument matches what GetInfoWindowContents produced for the same templates.
      If Template.NTMapTabTemplate1 <> "" Then
        GoogleMapCode = GoogleMapCode & "   GEvent.addListener(marker, ""click"", function() {" & vbCrLf
        If Template.NTMapTabTemplate2 = "" Then
          GoogleMapCode = GoogleMapCode & "     marker.openInfoWindowHtml(details);" & vbCrLf
        Else
          GoogleMapCode = GoogleMapCode & "     marker.openInfoWindowTabsHtml( details );" & vbCrLf
        End If
        GoogleMapCode = GoogleMapCode & "   });" & vbCrLf
      End If
      GoogleMapCode = GoogleMapCode & "   return marker;" & vbCrLf
      GoogleMapCode = GoogleMapCode & "}" & vbCrLf & vbCrLf


      ' The target pin sits at the map centre and is added straight away in the header, ahead of
      ' any record pins.
      If Template.NTShowTargetPin Then

        Dim details As String
        details = Template.NTMapTargetPin_Details
        ' As in GetContents, the text is made safe to sit inside a double-quoted JavaScript string.
        details = details.Replace("""", "'").Replace("\", "\\").Replace(vbCr, "\r").Replace(vbLf, "\n").Replace(ChrW(&H2028), "\u2028").Replace(ChrW(&H2029), "\u2029").Replace("<", "\x3C")

        'create specific function for the target postcode pin
        'so we need to add the apropriate code for the target postcode here
        GoogleMapCode = GoogleMapCode & "// Creates a marker whose info window displays the letter corresponding" & vbCrLf
        GoogleMapCode = GoogleMapCode & "// to the given index." & vbCrLf
        GoogleMapCode = GoogleMapCode & "function createTargetMarker(point, index, iconlocation, details) {" & vbCrLf
        GoogleMapCode = GoogleMapCode & "   // Create a lettered icon for this point using our icon class" & vbCrLf
        GoogleMapCode = GoogleMapCode & "   var icon = new GIcon(basetargeticon);" & vbCrLf
        GoogleMapCode = GoogleMapCode & "   icon.image = """ & Template.NTMapIconsLocation & "/icontarget.png"";" & vbCrLf
        GoogleMapCode = GoogleMapCode & "   var marker = new GMarker(point, icon);" & vbCrLf
        ' Escaping never empties a non-empty text, so only an empty target detail gives a pin with
        ' no click window.
        If details <> "" Then
          GoogleMapCode = GoogleMapCode & "   GEvent.addListener(marker, ""click"", function() {" & vbCrLf
          GoogleMapCode = GoogleMapCode & "     marker.openInfoWindowHtml(details);" & vbCrLf
          GoogleMapCode = GoogleMapCode & "   });" & vbCrLf
        End If
        GoogleMapCode = GoogleMapCode & "   return marker;" & vbCrLf
        GoogleMapCode = GoogleMapCode & "}" & vbCrLf

        ' details is placed between double quotes here, which is why its double quotes were turned
        ' into apostrophes above; the emitted function receives it through its own details
        ' parameter.
        GoogleMapCode = GoogleMapCode & "map.addOverlay(createTargetMarker(new GLatLng(" & TargetLatitude.ToString(Globalization.CultureInfo.InvariantCulture) & "," & TargetLongitude.ToString(Globalization.CultureInfo.InvariantCulture) & "), 0, """", """ & details & """));" & vbCrLf
      End If
      GoogleMapCode = GoogleMapCode & vbCrLf

  End Sub

  ''' <summary>
  ''' Appends the filtered-out pins before the regular pins, then closes the if block and load()
  ''' opened in SetHeader and ends the CDATA section and the script. Each call appends the buffers
  ''' and the closings again.
  ''' </summary>
  Public Sub SetFooter(ByVal Template As zTemplate)

      GoogleMapCode = GoogleMapCode & GoogleMapCodeFilteredOutPins & GoogleMapCodePins

      GoogleMapCode = GoogleMapCode & "}}" & vbCrLf
      GoogleMapCode = GoogleMapCode & "//]]>" & vbCrLf
      GoogleMapCode = GoogleMapCode & "</script>" & vbCrLf

  End Sub

  ''' <summary>
  ''' Called once per record after SetHeader. The first tab template is always filled and the others
  ''' only when set; GetContents gives an empty result for an unset one. New lines go to the front
  ''' of a buffer, so pins appear in reverse call order: records ranked 1, 2, 3 are written as 3, 2,
  ''' 1.
  ''' </summary>
  Public Sub SetDetails(ByVal Template As zTemplate, ByVal TypeFilter As String, ByVal NLYourID As Long, ByVal NLYourData1 As String, ByVal NLYourData2 As String, ByVal NLYourData3 As String, ByVal NLYourData4 As String, ByVal NLYourData5 As String, ByVal NLYourData6 As String, ByVal NLLatitude As String, ByVal NLLongitude As String, ByVal NLPostCode As String, ByVal NLDataAdded As String, ByVal NLType As String, ByVal Rank As Long, ByVal RankChar As String, ByVal km As Double, ByVal miles As Double)

    Dim DetailsContents As String = GetContents(Template.NTMapTabTemplate1, NLYourID, NLYourData1, NLYourData2, NLYourData3, NLYourData4, NLYourData5, NLYourData6, NLLatitude, NLLongitude, NLPostCode, NLDataAdded, NLType, Rank, RankChar, km, miles)
    Dim TabDetails2 As String = ""
    Dim TabDetails3 As String = ""
    Dim TabDetails4 As String = ""

      If Template.NTMapTabTemplate2 <> "" Then TabDetails2 = GetContents(Template.NTMapTabTemplate2, NLYourID, NLYourData1, NLYourData2, NLYourData3, NLYourData4, NLYourData5, NLYourData6, NLLatitude, NLLongitude, NLPostCode, NLDataAdded, NLType, Rank, RankChar, km, miles)
      If Template.NTMapTabTemplate3 <> "" Then TabDetails3 = GetContents(Template.NTMapTabTemplate3, NLYourID, NLYourData1, NLYourData2, NLYourData3, NLYourData4, NLYourData5, NLYourData6, NLLatitude, NLLongitude, NLPostCode, NLDataAdded, NLType, Rank, RankChar, km, miles)
      If Template.NTMapTabTemplate4 <> "" Then TabDetails4 = GetContents(Template.NTMapTabTemplate4, NLYourID, NLYourData1, NLYourData2, NLYourData3, NLYourData4, NLYourData5, NLYourData6, NLLatitude, NLLongitude, NLPostCode, NLDataAdded, NLType, Rank, RankChar, km, miles)

      Dim iconnumber As String = ""

      ' A record is filtered out when a filter is set and its type is not a substring of it. With
      ' filter AB, type B gives InStr 2 and is kept, while type C gives 0 and is filtered out. An
      ' empty type gives 1 against a non-empty filter, so it is always kept.
      If TypeFilter <> "" And InStr(TypeFilter, NLType) = 0 Then
        iconnumber = NLType
        If UCase(NLYourData6) = "NODETAILS" Then
          ' Latitude and longitude strings go into the script unchanged, so they must already be
          ' JavaScript numbers with a dot as the decimal separator.
          GoogleMapCodeFilteredOutPins = "map.addOverlay(createfilteredoutMarker2(new GLatLng(" & NLLatitude & "," & NLLongitude & "), " & Rank & ", """ & Template.NTMapIconsLocation & "/icon" & iconnumber & ".png"", """"));" & vbCrLf & GoogleMapCodeFilteredOutPins
        Else
          GoogleMapCodeFilteredOutPins = "map.addOverlay(createfilteredoutMarker(new GLatLng(" & NLLatitude & "," & NLLongitude & "), " & Rank & ", """ & Template.NTMapIconsLocation & "/icon" & iconnumber & ".png"", " & GetInfoWindowContents(Template, DetailsContents, TabDetails2, TabDetails3, TabDetails4) & "));" & vbCrLf & GoogleMapCodeFilteredOutPins
        End If
      Else
        If Template.NTUseNumberedPins = True Then
          ' Rank converts implicitly to text, giving a numbered image name such as icon12.png for
          ' rank 12.
          iconnumber = Rank
          GoogleMapCodePins = "map.addOverlay(createMarker(new GLatLng(" & NLLatitude & "," & NLLongitude & "), " & Rank & ", """ & Template.NTMapIconsLocation & "/icon" & iconnumber & ".png"", " & GetInfoWindowContents(Template, DetailsContents, TabDetails2, TabDetails3, TabDetails4) & "));" & vbCrLf & GoogleMapCodePins
        Else
          GoogleMapCodePins = "map.addOverlay(createMarker(new GLatLng(" & NLLatitude & "," & NLLongitude & "), " & Rank & ", """ & Template.NTMapIconsLocation & "/icon.png"", " & GetInfoWindowContents(Template, DetailsContents, TabDetails2, TabDetails3, TabDetails4) & "));" & vbCrLf & GoogleMapCodePins
        End If
      End If

  End Sub

  ''' <summary>
  ''' Returns JavaScript source text rather than plain text. It gives an empty string literal when
  ''' there is no first tab template, a quoted string for one template, and an array literal of
  ''' GInfoWindowTab objects for two to four. Templates count only while they are consecutive: if
  ''' the third is empty, the fourth is ignored. The details are wrapped in double quotes as they
  ''' are, so they must already be escaped by GetContents.
  ''' </summary>
  Public Function GetInfoWindowContents(ByVal Template As zTemplate, ByVal Details1 As String, ByVal Details2 As String, ByVal Details3 As String, ByVal Details4 As String) As String
    If Template.NTMapTabTemplate1 = "" Then
      Return """"""  'return empty string
    ElseIf Template.NTMapTabTemplate2 = "" Then
      Return """" & Details1 & """"
    ElseIf Template.NTMapTabTemplate3 = "" Then
      Return "[new GInfoWindowTab(""" & Template.TabName1 & """, """ & Details1 & """), new GInfoWindowTab(""" & Template.TabName2 & """, """ & Details2 & """)]"
    ElseIf Template.NTMapTabTemplate4 = "" Then
      Return "[new GInfoWindowTab(""" & Template.TabName1 & """, """ & Details1 & """), new GInfoWindowTab(""" & Template.TabName2 & """, """ & Details2 & """), new GInfoWindowTab(""" & Template.TabName3 & """, """ & Details3 & """)]"
    Else
      Return "[new GInfoWindowTab(""" & Template.TabName1 & """, """ & Details1 & """), new GInfoWindowTab(""" & Template.TabName2 & """, """ & Details2 & """), new GInfoWindowTab(""" & Template.TabName3 & """, """ & Details3 & """), new GInfoWindowTab(""" & Template.TabName4 & """, """ & Details4 & """)]"
    End If
  End Function


  ''' <summary>
  ''' Fills the placeholder tokens of one tab template with a record's values and escapes the result
  ''' for use inside a double-quoted JavaScript string. The replacements run in order, so text
  ''' inserted for an earlier token is still scanned for later tokens.
  ''' </summary>
  Public Function GetContents(ByVal TemplateContents As String, ByVal NLYourID As Long, ByVal NLYourData1 As String, ByVal NLYourData2 As String, ByVal NLYourData3 As String, ByVal NLYourData4 As String, ByVal NLYourData5 As String, ByVal NLYourData6 As String, ByVal NLLatitude As String, ByVal NLLongitude As String, ByVal NLPostCode As String, ByVal NLDataAdded As String, ByVal NLType As String, ByVal Rank As Long, ByVal RankChar As String, ByVal km As Double, ByVal miles As Double)

      ' In Visual Basic a string compares equal to Nothing when it is empty as well, so both an
      ' unset and an empty template give an empty result.
      If TemplateContents = Nothing Then Return ""

      Dim msg As String

      msg = TemplateContents.Replace("_yourid_", NLYourID)
      msg = msg.Replace("_yourdata1_", NLYourData1)
      msg = msg.Replace("_yourdata2_", NLYourData2)
      msg = msg.Replace("_yourdata3_", NLYourData3)
      msg = msg.Replace("_yourdata4_", NLYourData4)
      msg = msg.Replace("_yourdata5_", NLYourData5)
      msg = msg.Replace("_yourdata6_", NLYourData6)
      msg = msg.Replace("_latitude_", NLLatitude)
      msg = msg.Replace("_longitude_", NLLongitude)
      msg = msg.Replace("_postcode_", NLPostCode)
      msg = msg.Replace("_dateadded_", NLDataAdded)
      msg = msg.Replace("_type_", NLType)
      ' Rank and km become text by implicit conversion in the current culture, while miles is
      ' formatted to one decimal place, e.g. 3.46 gives 3.5 and 0.04 gives 0.0.
      msg = msg.Replace("_rank_", Rank)
      msg = msg.Replace("_alphcount_", RankChar)
      msg = msg.Replace("_km_", km)
      msg = msg.Replace("_mile_", Format(miles, "###0.0"))

      ' Double quotes become apostrophes rather than being escaped, so quoted HTML attributes in a
      ' template survive as single-quoted ones.
      msg = msg.Replace("""", "'")
      ' Backslashes are doubled before the \r, \n and other escapes are inserted; otherwise the
      ' new backslashes would be doubled too. For example, a\b followed by CRLF becomes a\\b\r\n.
      msg = msg.Replace("\", "\\")
      msg = msg.Replace(vbCr, "\r")
      msg = msg.Replace(vbLf, "\n")
      ' U+2028 and U+2029 end a line inside a JavaScript string literal, so they are written as
      ' escapes instead.
      msg = msg.Replace(ChrW(&H2028), "\u2028")
      msg = msg.Replace(ChrW(&H2029), "\u2029")
      ' Writing < as \x3C keeps a literal </script> in the data from closing the enclosing script
      ' element, while JavaScript still reads it as < when the string is evaluated.
      msg = msg.Replace("<", "\x3C")

      Return msg

  End Function

End Class
