Imports System.Numerics

''' <summary>
''' Extensions to the VB Math namespace.
''' </summary>
Public Module MathExtensions

	''' <summary>
	''' Rounds a number to the nearest ten.
	''' </summary>
	''' <param name="num">A number.</param>
	Public Function RoundTen(ByVal num as Nullable(Of Decimal)) as Nullable(Of Integer)
		' Nothing in gives Nothing out.
		If Not num.HasValue Then Return Nothing
		Return RoundTen(num.Value)
	end Function

	''' <summary>
	''' Rounds a number to the nearest ten.
	''' </summary>
	''' <param name="num">A number.</param>
	Public Function RoundTen(ByVal num as Decimal) as Integer
		' Math.Round on a Double rounds midpoints to even: 25 becomes 2.5, then 2, then 20, but 35
		' becomes 40. Results outside the Integer range throw OverflowException on conversion.
		Return Math.Round(CDbl(num) / 10 , 0) * 10
	end Function

#Region " Standard deviation "

	''' <summary>
	''' Calculates Population Standard Deviation.
	''' </summary>
	''' <param name="list">A list of values.</param>
	''' <remarks>Provides better accuracy than values.StdDev().</remarks>
	<System.Runtime.CompilerServices.Extension()> _
	Public Function StdDev(ByVal list As IEnumerable(Of Decimal)) As Decimal
		Return StdDevEx(list, Function(d) d, 0)
	End Function

	''' <summary>
	''' Calculates Population Standard Deviation.
	''' </summary>
	''' <param name="list">A list of values.</param>
	''' <param name="values">A selector function to apply to generic type to convert to decimal value.</param>
	''' <remarks>Provides better accuracy than values.StdDev().</remarks>
	<System.Runtime.CompilerServices.Extension()> _
	Public Function StdDev(Of T)(ByVal list As IEnumerable(Of T), ByVal values As Func(Of T, Decimal)) As Decimal
		Return StdDevEx(list, values, 0)
	End Function

	''' <summary>
	''' Calculates Population Standard Deviation.
	''' </summary>
	''' <param name="list">A list of values.</param>
	''' <param name="values">A selector function to apply to generic type to convert to double value.</param>
	''' <remarks>Provides better accuracy than values.StdDev().</remarks>
	<System.Runtime.CompilerServices.Extension()> _
	Public Function StdDev(Of T)(ByVal list As IEnumerable(Of T), ByVal values As Func(Of T, Double)) As Double
		Return StdDevEx(list, values, 0)
	End Function

	''' <summary>
	''' Calculates Sample Standard Deviation.
	''' </summary>
	''' <param name="list">A list of values.</param>
	''' <param name="values">A selector function to apply to generic type to convert to double value.</param>
	''' <remarks>Provides better accuracy than values.StdDev().</remarks>
	<System.Runtime.CompilerServices.Extension()> _
	Public Function StdDevS(Of T)(ByVal list As IEnumerable(Of T), ByVal values As Func(Of T, Double)) As Double
		Return StdDevEx(list, values, 1)
	End Function


	''' <summary>
	''' Reads the list only once, so a single-pass sequence works.
	''' </summary>
	<System.Runtime.CompilerServices.Extension()> _
	Private Function StdDevEx(Of T)(ByVal list As IEnumerable(Of T), ByVal values As Func(Of T, Double), ByVal nMinus As Integer) As Double
		Dim mean As Double = 0.0
		Dim rolling_sum As Double = 0.0
		Dim results As Double = 0
		Dim count As Integer = 0

		' Welford's method updates the mean and the sum of squared deviations in one pass,
		' avoiding the cancellation of sum-of-squares minus squared sum. For 2 and 4, the mean
		' goes 2, 3 and the sum goes 0, 2, so the population value is Sqrt(2/2) = 1 and the sample
		' value is Sqrt(2/1) ≈ 1.414.
		For Each i As Double In list.Select(values)
			count += 1
			Dim delta As Double = i - mean
			mean += delta / Convert.ToDouble(count)
			rolling_sum += delta * (i - mean)
		Next

		' nMinus is 0 for population and 1 for sample. An empty list, or a one-value sample,
		' returns 0 instead of dividing by zero.
		If count > nMinus Then results = Math.Sqrt(rolling_sum / Convert.ToDouble(count - nMinus))
		Return results
	End Function

	<System.Runtime.CompilerServices.Extension()> _
	Private Function StdDevEx(Of T)(ByVal list As IEnumerable(Of T), ByVal values As Func(Of T, Decimal), ByVal nMinus As Integer) As Decimal
		Dim mean As Decimal = 0
		Dim rolling_sum As Decimal = 0
		Dim results As Decimal = 0
		Dim count As Integer = 0

		For Each i As Decimal In list.Select(values)
			count += 1
			Dim delta As Decimal = i - mean
			mean += delta / Convert.ToDecimal(count)
			rolling_sum += delta * (i - mean)
		Next

		' Math.Sqrt exists only for Double, so the result carries Double precision.
		If count > nMinus Then results = Math.Sqrt(rolling_sum / Convert.ToDecimal(count - nMinus))
		Return results
	End Function

#End Region

	''' <summary>
	''' Returns Coefficient of Variation of a list of numbers.
	''' </summary>
	''' <param name="list">A list of numbers.</param>
	<System.Runtime.CompilerServices.Extension()>
	Public Function CoV(list As IEnumerable(Of Decimal)) As Nullable(Of Decimal)
		' The list is enumerated three times here, so it must give the same values on each pass.
		' An empty list, or a mean of 0, returns Nothing. The values 2 and 4 give (1/3)*100 ≈
		' 33.33.
		If list.Any Then
			Dim mean As Decimal = list.Average
			Dim stdv As Decimal = list.StdDev
			If mean <> 0 Then
				Return (stdv/mean)*100
			End If
		End If
		Return Nothing
	End Function

End Module
