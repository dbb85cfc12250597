Imports System.Text.RegularExpressions

Partial Public Class ChartForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the deviation percent at the last bar, rounded to two decimals and shown in Label5
    ''' when nplot is 2. It is compared with franklin1, its value one bar earlier, to choose the
    ''' arrow.
    ''' </summary>
    Dim franklin As Double

    ''' <summary>
    ''' Fills the quote caption from the bars now in PriceHistory and from the indicator modules.
    ''' Label2 gets the date, last, open, high, low and previous value, Label4 the change and
    ''' percent change, and Label5 with Label7 the value and direction of the indicator chosen by
    ''' nplot. Intraday data (intra = 1) takes its figures from today's bars, otherwise from the
    ''' last bar. Every label is blanked first, so an Exit Try or a caught exception leaves the rest
    ''' empty.
    ''' </summary>
    Function RefreshQuotes()

  ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
  '''''  caption and Scrollers
  ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim gx As Integer = 0
        ' gx and lx are the lengths the price strings and the change string are cut to.
        Dim lx As Integer = 0
        ' Holds the close of the first bar found before today's session. Its last entry is the
        ' reference close for the intraday change.
        Dim price As New ArrayList

        Try

            Me.FlowLayoutPanel1.BringToFront()
            Me.FlowLayoutPanel2.BringToFront()
            Me.Label1.BringToFront()
            Me.Label4.BringToFront()
            Me.Label2.BringToFront()

            Me.FlowLayoutPanel1.Visible = True
            Me.FlowLayoutPanel2.Visible = True
            Me.Label1.Visible = True
            Me.Label4.Visible = True
            Me.Label2.Visible = True

            Me.Label1.Text = ""
            Me.Label2.Text = ""
            Me.Label4.Text = ""
            Me.Label5.Text = ""
            Me.Label6.Text = ""
            Me.Label7.Text = ""

            ' lcount is the index of the last bar; indicator values are read there and at the bar
            ' before.
            lcount = PriceHistory.GetCount() - 1  'array count
            If intra = 1 Then
                ' Walks back from the last bar while bars fall on or after its date and have a
                ' nonzero time, collecting their closes. The first bar that fails adds its close
                ' to price and ends the walk. With the prior session's last bar at 95 and today at
                ' 96 to 99, tim gets closes 99, 98, 97, 96 and price gets close 95. Index 0 is
                ' never examined.
                Dim eoddate As Date = PriceHistory.GetDate(PriceHistory.GetCount() - 1)
                Dim eodtime As Double = eoddate.ToOADate
                Dim i As Object = PriceHistory.GetCount() - 1
                Dim tim As New ArrayList

                Do While i > 0
                    Dim bardate As Date = PriceHistory.GetDate(i)
                    Dim bartime As Object = PriceHistory.GetTime(i)
                    If bardate.ToOADate >= eodtime And bartime > 0 Then
                        tim.Add(PriceHistory.GetClose(i))
                        i = i - 1
                    Else
                        price.Add(PriceHistory.GetClose(i))
                        i = i + 1
                        Exit Do
                    End If
                Loop
                ' After reversing, tim runs oldest to newest, so its two ends are today's open and
                ' last close.
                tim.Reverse()

                lablast = tim(tim.Count - 1)   'today intraday last index
                eodprice = If(price.Count > 0, price(price.Count - 1), 0) 'eod last index
                labopen = tim(0)
                ' The previous value is the close one bar before the last, or the single bar
                ' itself when tim has only one entry.
                labpre = tim(Math.Max(tim.Count - 2, 0))
                ' Sorting comes after open, last and previous are taken, so low and high are the
                ' smallest and largest of today's closes.
                tim.Sort()
                lablow = tim(0)
                labhigh = tim(tim.Count - 1)

                ' Change is measured against the previous session's close when one was found,
                ' otherwise against the previous intraday bar. A reference of 50 and a last of 51
                ' give 1 and 2.
                If eodprice > 0 Then
                    labchn = Math.Round(lablast - eodprice, 2)
                    labpchn = Math.Round(labchn / eodprice * 100, 2)
                Else
                    labchn = Math.Round(lablast - labpre, 2)
                    labpchn = Math.Round(labchn / labpre * 100, 2)
                End If

                ' The '$' suffix added here is stripped again by Replace before the sign test that
                ' colors Label4.
                labpchn = labpchn + "$"

                labexchn = PriceHistory.GetExchangeCode()
                ' With no exchange code from the data, it is inferred from four patterns, each
                ' matched from the symbol's second character. A hit on the first or third gives
                ' one label, the second or fourth another, and no hit a third.
                If labexchn = "" Then
                    Dim tsx As Regex = New Regex("-Ōɒ")
                    Dim tsxv As Regex = New Regex("-ŀɎ")
                    Dim Nasdq As Regex = New Regex("JŐɇ͈")
                    Dim NYSE As Regex = New Regex("GŗɆ͑я")

                    Dim one As Match = tsx.Match(currentsymbol, 1)
                    Dim onev As Match = tsxv.Match(currentsymbol, 1)


                    Dim two As Match = Nasdq.Match(currentsymbol, 1)
                    Dim twonyse As Match = NYSE.Match(currentsymbol, 1)

                    If one.Success Or two.Success Then
                        labexchn = "MőɄ"
                    ElseIf onev.Success Or twonyse.Success Then
                        labexchn = "AőɄ"
                    Else
                        labexchn = "Mĭɀ"
                    End If
                End If

            Else
                ' End of day: the figures come from the last bar. An empty last close ends the
                ' update with the labels still blank.
                Me.lablast = PriceHistory.GetClose(lcount)

                If lablast = "" Then
                    Exit Try
                End If

                labopen = PriceHistory.GetOpen(lcount)
                labhigh = PriceHistory.GetHigh(lcount)
                lablow = PriceHistory.GetLow(lcount)
                ' The previous value comes from GetPreviousOpen, not from the prior close.
                labpre = PriceHistory.GetPreviousOpen()

                ' Without a previous value, placeholder text fills previous, change and percent
                ' change. The exchange is then inferred from the symbol as in the intraday branch.
                If labpre = "" Then
                    labpre = "3Ĭȱ"
                    labchn = "3Ĭȱ"
                    labpchn = "4ĭȲ̤"

                    Dim tsx As Regex = New Regex("-Ōɒ")
                    Dim tsxv As Regex = New Regex("-ŀɎ")
                    Dim Nasdq As Regex = New Regex("JŐɇ͈")
                    Dim NYSE As Regex = New Regex("GŗɆ͑я")

                    Dim one As Match = tsx.Match(currentsymbol, 1)
                    Dim onev As Match = tsxv.Match(currentsymbol, 1)


                    Dim two As Match = Nasdq.Match(currentsymbol, 1)
                    Dim twonyse As Match = NYSE.Match(currentsymbol, 1)

                    If one.Success Or two.Success Then
                        labexchn = "MőɄ"
                    ElseIf onev.Success Or twonyse.Success Then
                        labexchn = "AőɄ"
                    Else
                        labexchn = "Mĭɀ"
                    End If

                Else
                    labchn = PriceHistory.GetChange()
                    labpchn = PriceHistory.GetPercentChange()
                    labexchn = PriceHistory.GetExchangeCode()
                End If
            End If

            ' Each indicator is read at the last bar and mostly at the bar before too. These
            ' pairs, along with MACD against its signal and fast against slow stochastic, decide
            ' the arrow in Label7.
            franklin = MovingAverageCalculator.GetDeviationPercent(lcount)
            franklin1 = MovingAverageCalculator.GetDeviationPercent(lcount - 1)
            fastoc = StochasticOscillator.GetFastStochastic(lcount)
            slowstoc = StochasticOscillator.GetSlowStochastic(lcount)
            rsindex = RsiModule.GetRsiAt(lcount)
            rsindex1 = RsiModule.GetRsiAt(lcount - 1)
            aroos = AroonCalculator.GetAroonOscillator(lcount)
            aroos1 = AroonCalculator.GetAroonOscillator(lcount - 1)
            macdata = MacdIndicator.GetMacd(lcount)
            macsig = MacdIndicator.GetSignal(lcount)
            mfindex = MfiIndicator.GetMoneyFlow(lcount)
            mfindex1 = MfiIndicator.GetMoneyFlow(lcount - 1)
            prate = RateOfChangeModule.GetRocAt(lcount)
            prate1 = RateOfChangeModule.GetRocAt(lcount - 1)
            cmflow = ChaikinMoneyFlowCalculator.GetChaikinMoneyFlow(lcount)
            cmflow1 = ChaikinMoneyFlowCalculator.GetChaikinMoneyFlow(lcount - 1)

            'caption convert to 2 decimal
            Dim location As Int32 = lablast.IndexOf("/")
            ' location is where '/' sits in lablast. At index 6 or later the update stops before
            ' any label text is set.
            If location >= 6 Then Exit Try  'for double.max error
            Dim locchn As Int32 = labchn.IndexOf("/")

            ' Strings are cut to gx = location + 2 characters, so one character survives after the
            ' '/': '12/3456' becomes '12/3'. The other prices use lablast's gx rather than their
            ' own position, and are cut only when their '/' is at index 2 or later. The change
            ' string uses its own lx.
            gx = location + 2
            lx = locchn + 2
            If lablast.Length > (gx) Then
                If lablast.IndexOf("/") >= 2 Then lablast = lablast.Remove(gx, lablast.Length - gx)
                If labopen.IndexOf("/") >= 2 Then labopen = labopen.Remove(gx, labopen.Length - gx)
                If labhigh.IndexOf("/") >= 2 Then labhigh = labhigh.Remove(gx, labhigh.Length - gx)
                If lablow.IndexOf("/") >= 2 Then lablow = lablow.Remove(gx, lablow.Length - gx)
                If labpre.IndexOf("/") >= 2 Then labpre = labpre.Remove(gx, labpre.Length - gx)
                If labchn.IndexOf("/") >= 0 Then labchn = labchn.Remove(lx, labchn.Length - lx)

            End If

            ' Exchange labels longer than four characters are put in proper case and cut to six
            ' characters.
            If labexchn.Length > 4 Then
                labexchn = StrConv(labexchn, vbProperCase)
                labexchn = Strings.Left(labexchn, 6)
            End If

            ' Indicator values are rounded to two decimals before they are displayed and compared,
            ' so values that differ only past two decimals compare equal.
            franklin = Math.Round(franklin, 2)
            franklin1 = Math.Round(franklin1, 2)
            fastoc = Math.Round(fastoc, 2)
            slowstoc = Math.Round(slowstoc, 2)
            rsindex = Math.Round(rsindex, 2)
            rsindex1 = Math.Round(rsindex1, 2)
            aroos = Math.Round(aroos, 2)
            aroos1 = Math.Round(aroos1, 2)
            macdata = Math.Round(macdata, 2)
            macsig = Math.Round(macsig, 2)
            mfindex = Math.Round(mfindex, 2)
            mfindex1 = Math.Round(mfindex1, 2)
            prate = Math.Round(prate, 2)
            prate1 = Math.Round(prate1, 2)
            cmflow = Math.Round(cmflow, 2)
            cmflow1 = Math.Round(cmflow1, 2)

            '''''''''''''''''''''''
            'Label4 change color
            '''''''''''''''''''''''
            If labpchn.Replace("$", "") < 0 Then
                ' Label4 is red for a negative percent change, green for positive and black for
                ' zero, judged after the '$' suffix is stripped.
                Me.Label4.ForeColor = Color.Red
            ElseIf labpchn.Replace("$", "") > 0 Then
                Me.Label4.ForeColor = Color.FromArgb(0, 204, 0)
            ElseIf labpchn.Replace("$", "") = 0 Then
                Me.Label4.ForeColor = Color.Black
            End If

            ' The placeholder set when no previous value exists is swapped for the display
            ' placeholder only after the color test above.
            If labpre = "3Ĭȱ" Then
                labpre = "Mĭɀ"
                labchn = "Mĭɀ"
                labpchn = "Mĭɀ"
            End If

            ' The date caption is the last bar's day followed by the month name taken from ltime
            ' at Month - 1.
            Dim lasttime As Date = PriceHistory.GetDate(lcount)
            Dim ltime() As Object = {"Iţɯ", "Eŧɣ", "Nţɳ", "BŲɳ", "Nţɸ", "Iŷɯ", "Iŷɭ", "Bŷɦ", "Pŧɱ", "Lšɵ", "Mŭɷ", "Gŧɢ"}
            Dim lmon = lasttime.Day & "!" & ltime(lasttime.Month - 1)
            Me.Label1.Text = ""
            Me.Label2.Text = lmon & "" & lablast & "" & labopen & "" & labhigh & "" & lablow & "" & labpre

            Me.Label4.Text = labchn & "" + labpchn & ""
            Dim nfont As New Font("", 11, FontStyle.Regular)
            Dim rfont As New Font("DŶɪͣѭ", 8, FontStyle.Bold)
            ' With havewings at 0, Label7 uses the first family of the private font collection,
            ' falling back to nfont if that fails. The 'q' and 'p' written to Label7 below are
            ' drawn in whichever font is set here.
            If PriceHistory.havewings = 0 Then
                Try
                    Me.Label7.Font = New Font(_fontCollection.Families(0), 11, FontStyle.Regular)
                Catch ex As Exception
                    Me.Label7.Font = nfont
                End Try
            Else
                Me.Label7.Font = nfont
            End If

            ' Label5 and Label7 start red; each case below turns them green only when its test
            ' holds.
            Me.Label7.ForeColor = Color.Red
            Me.Label5.ForeColor = Color.Red
            Me.Label5.Text = ""
            Me.Label6.Text = ""
            Me.Label7.Text = ""

            ' nplot picks the indicator: 2 deviation percent, 3 fast stochastic, 4 RSI, 5 Aroon
            ' oscillator, 6 MACD, 7 money flow, 8 rate of change and 9 Chaikin money flow. Any
            ' other value leaves Label5 and Label7 empty. In each case, a value equal to 1.79E+308
            ' ends the update.
            Select Case nplot
                Case 2
                    If franklin = 1.79E+308 Then Exit Try
                    Me.Label6.Text = ""
                    ' The value is green at zero or above, and the arrow is 'q' only when the
                    ' value rose above the prior bar's.
                    If franklin >= 0 Then Me.Label5.ForeColor = Color.FromArgb(0, 204, 0)
                    Me.Label5.Text = franklin                           'SET FRANKLIN LABEL 
                    If franklin > franklin1 Then
                        Me.Label7.ForeColor = Color.FromArgb(0, 204, 0)
                        Me.Label7.Text = "q"
                    Else
                        Label7.Text = "p"
                    End If
                Case 3
                    If fastoc = 1.79E+308 Then Exit Try
                    Me.Label6.Text = ""
                    ' The value is green at 30 or above, and the arrow is 'q' when the fast line
                    ' is above the slow.
                    If fastoc >= 30 Then Me.Label5.ForeColor = Color.FromArgb(0, 204, 0)
                    Me.Label5.Text = fastoc
                    If fastoc > slowstoc Then
                        Me.Label7.ForeColor = Color.FromArgb(0, 204, 0)
                        Me.Label7.Text = "q"
                    Else
                        Label7.Text = "p"
                    End If
                Case 4
                    If rsindex = 1.79E+308 Then Exit Try
                    Me.Label6.Text = ""
                    Me.Label5.Text = rsindex
                    ' RSI at 60 or more is always up and 40 or less always down. In between, the
                    ' direction follows the prior bar: 55 after 52 gives a green 'q', while 55
                    ' after 57 stays red with 'p'.
                    If rsindex >= 60 Then
                        Me.Label5.ForeColor = Color.FromArgb(0, 204, 0)
                        Me.Label7.ForeColor = Color.FromArgb(0, 204, 0)
                        Me.Label7.Text = "q"
                    ElseIf rsindex > 40 And rsindex < 60 Then
                        If rsindex >= rsindex1 Then
                            Me.Label5.ForeColor = Color.FromArgb(0, 204, 0)
                            Me.Label7.ForeColor = Color.FromArgb(0, 204, 0)
                            Me.Label7.Text = "q"
                        Else
                            Me.Label7.Text = "p"
                        End If
                    ElseIf rsindex <= 40 Then
                        Me.Label7.Text = "p"
                    End If
                Case 5
                    If aroos = 1.79E+308 Then Exit Try
                    Label6.Text = ""
                    Me.Label5.Text = aroos
                    If aroos >= 0 Then Me.Label5.ForeColor = Color.FromArgb(0, 204, 0)
                    ' Aroon uses >=, so an unchanged value counts as up.
                    If aroos >= aroos1 Then
                        Me.Label7.ForeColor = Color.FromArgb(0, 204, 0)
                        Me.Label7.Text = "q"
                    Else
                        Me.Label7.Text = "p"
                    End If

                Case 6
                    If macdata = 1.79E+308 Then Exit Try
                    Label6.Text = ""
                    Me.Label5.Text = macdata
                    If macdata > 0 Then Me.Label5.ForeColor = Color.FromArgb(0, 204, 0)

                    ' MACD strictly above its signal line gives 'q'.
                    If macdata > macsig Then
                        Me.Label7.ForeColor = Color.FromArgb(0, 204, 0)
                        Me.Label7.Text = "q"
                    Else
                        Me.Label7.Text = "p"
                    End If
                Case 7
                    If mfindex = 1.79E+308 Then Exit Try
                    Me.Label6.Text = ""
                    Me.Label5.Text = mfindex
                    ' Money flow at 80 or more is up and 50 or less is down. Between them it is up
                    ' when it is not lower than the prior bar.
                    If mfindex >= 80 Then
                        Me.Label5.ForeColor = Color.FromArgb(0, 204, 0)
                        Me.Label7.ForeColor = Color.FromArgb(0, 204, 0)
                        Me.Label7.Text = "q"
                    ElseIf mfindex > 50 And mfindex < 80 Then
                        If mfindex >= mfindex1 Then
                            Me.Label5.ForeColor = Color.FromArgb(0, 204, 0)
                            Me.Label7.ForeColor = Color.FromArgb(0, 204, 0)
                            Me.Label7.Text = "q"
                        Else
                            Me.Label7.Text = "p"
                        End If
                    ElseIf mfindex <= 50 Then
                        Me.Label7.Text = "p"
                    End If

                Case 8
                    If prate = 1.79E+308 Then Exit Try
                    Me.Label6.Text = ""
                    Me.Label5.Text = prate
                    If prate > 0 Then Me.Label5.ForeColor = Color.FromArgb(0, 204, 0)
                    ' Rate of change must be strictly above the prior bar's value to get 'q'.
                    If prate > prate1 Then
                        Me.Label7.ForeColor = Color.FromArgb(0, 204, 0)
                        Me.Label7.Text = "q"
                    Else
                        Me.Label7.Text = "p"
                    End If
                Case 9
                    If cmflow = 1.79E+308 Then Exit Try
                    Me.Label6.Text = ""
                    Me.Label5.Text = cmflow
                    If cmflow > 0 Then Me.Label5.ForeColor = Color.FromArgb(0, 204, 0)
                    ' Chaikin money flow is green above zero, and gets 'q' only when strictly
                    ' above the prior bar.
                    If cmflow > cmflow1 Then
                        Me.Label7.ForeColor = Color.FromArgb(0, 204, 0)
                        Me.Label7.Text = "q"
                    Else
                        Me.Label7.Text = "p"
                    End If
                Case Else
                    Exit Select
            End Select

        Catch ex As Exception


        End Try

    End Function
End Class
