Public Class zDistance

	Private Const pi As Double = 3.14159265358979

	Public Function distance(ByRef lat1, ByRef lon1, ByRef lat2, ByRef lon2, ByRef unit)
		Dim theta = lon1 - lon2
		Dim dist

		dist = Math.Sin(deg2rad(lat1)) * Math.Sin(deg2rad(lat2)) + Math.Cos(deg2rad(lat1)) * Math.Cos(deg2rad(lat2)) * Math.Cos(deg2rad(theta))

		dist = acos(dist)
		dist = rad2deg(dist)
		' Degrees times 60 gives arc minutes; one degree comes to 69.09 miles.
		Dim miles = dist * 60 * 1.1515

		Select Case UCase(unit)
			Case "K"
				miles = miles * 1.609344
			Case "N"
				miles = miles * 0.8684
		End Select

		Return miles
	End Function

	Public Function acos(ByRef Rad)
		Dim returnVar As Object = 0

		' 1 or more keeps the default 0 and -1 or less returns pi, because Sqrt(1 - Rad*Rad) is
		' zero there, or NaN where rounding takes Rad just past 1 or -1.
		If Math.Abs(Rad) < 1 Then
			returnVar = pi / 2 - Math.Atan(Rad / Math.Sqrt(1 - Rad * Rad))
		ElseIf Rad < 0 Then
			returnVar = pi
		End If

		Return returnVar
	End Function

	Public Function deg2rad(ByRef Deg)
		Return (Deg * pi) / 180
	End Function
	Public Function rad2deg(ByRef Rad)
		Return (Rad * 180) / pi
	End Function

End Class
