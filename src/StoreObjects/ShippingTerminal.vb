' Callers fill in the order's addresses, weight, size, item count and total through the
' properties, then call Calculate with a shipping method ID. Calculate runs Load first, which
' copies the method's type code and price into shared fields, and then picks a route on that type
' code: a local price calculation, a postal rate query sent as a GET, a carrier rate query posted
' as XML, or a data-layer lookup by order total. Most failures come back as -1, but postal network
' errors, number-conversion errors and data-layer exceptions leave Calculate as an
' ArgumentException. ValidateType checks per-type weight, size and country limits without
' contacting any service, and Calculate does not call it.
Option Strict Off
Option Explicit On 

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Web
Imports System.Xml
Imports System.IO
Imports System.Text
Imports System.Net
Imports System.Web.Mail
Imports GarbeTor.DataLayer
Imports GarbeTor.StoreObjects

Namespace StoreObjects

#Region " ShippingTerminal Object "

    ''' <summary>
    ''' Holds an order's shipping inputs and turns them into a charge for one shipping method. For
    ''' flat rate the method's price is the whole charge, for per item it is the charge per item,
    ''' and for postal methods the postage is returned (the cart adds the price). Weights are in pounds and
    ''' dimensions in inches. Carrier and postal requests read their server and credentials from
    ''' application state and write to the request trace, so an active HttpContext is required.
    ''' </summary>
    Public Class ShippingTerminal

        ''' <summary>
        ''' Load sets this to the ID it was given, whether or not loading succeeded, and it stays -1
        ''' until the first Load. Calculate passes it to the order-total table lookup for type
        ''' "100".
        ''' </summary>
        Private iShipMethodID As Integer   'Current Shipping Method
        ''' <summary>
        ''' Type code of the loaded method as a string, which Calculate matches against "1" to "18"
        ''' and "100". It holds "-1" before Load and after a failed Load; that value matches no
        ''' route and so yields -1.
        ''' </summary>
        Private sShipMethodType As String                    'Current Shipping Type

        ' current shipping method cost
        Private dPrice As Double
        ' basics about calculating shipping
        Private sSourceZip As String               ' from zip
        ''' <summary>
        ''' Both zips are trimmed before they go into the postal request but are written unchanged
        ''' into the carrier request, where an empty destination zip makes the city be sent instead.
        ''' </summary>
        Private sDestinationZip As String          ' destination (customer) zip

        Private sSourceCountry As String
        Private iSourceCountryCode As Integer
        ''' <summary>
        ''' Sent as the shipper's CountryCode in the carrier request; New defaults it to "US", so it
        ''' only needs setting for another origin.
        ''' </summary>
        Private sSourceCountryAbbr As String

        Private iSourceRegionCode As Integer
        ''' <summary>
        ''' Filled only by the SourceRegionCode setter from a Region lookup; nothing in this class
        ''' reads it apart from its read-only property.
        ''' </summary>
        Private sSourceRegionAbbreviation As String

        ''' <summary>
        ''' Country name sent, trimmed, as Country in the international postal request; no other
        ''' route reads it.
        ''' </summary>
        Private sDestinationCountry As String           ' destination (customer) country name
        ''' <summary>
        ''' ValidateType treats any value above 1 as foreign and rejects the domestic postal types
        ''' "3" to "5" for it; 1, 0 and the default -1 all pass as domestic.
        ''' </summary>
        Private iDestinationCountryCode As Integer  ' destination (customer) country code
        ''' <summary>
        ''' Written as the ShipTo CountryCode of the carrier request, and left out of that request
        ''' when empty.
        ''' </summary>
        Private sDestinationCountryAbbr As String

        Private iDestinationRegionCode As Integer
        ''' <summary>
        ''' Filled only by the DestinationRegionCode setter; nothing else here reads it.
        ''' </summary>
        Private sDestinationRegionAbbreviation As String

        ''' <summary>
        ''' Used only by the carrier request, and only when DestinationZip is empty.
        ''' </summary>
        Private sDestinationCity As String

        ' number of items in the order
        Private iItemCount As Integer
        ' listing of each item and its weight, all compiled into a total weight
        Private dTotalWeight As Double
        'listing of each item and its dimensions (length, width, height) , all compiled into a total dimension
        Private dTotalLengthXGirth As Double
        ''' <summary>
        ''' Individual package sides in inches. The carrier request gets a Dimensions block only
        ''' when at least one side is above zero, each rounded to two decimals. No route derives
        ''' TotalLengthXGirth from these.
        ''' </summary>
        Private dTotalLength As Double
        Private dTotalWidth As Double
        Private dTotalHeight As Double

        'Error Variables for errors returned from third parties 
        Private sErrorCode As String
        ''' <summary>
        ''' After New, only UPSRateRequest writes these two and nothing resets them, so a message
        ''' from an earlier carrier call remains until a later response overwrites it.
        ''' </summary>
        Private sErrorMessage As String

        ' order total, used for shipping factors
        Private dOrderTotal As Double

        Public Property SourceZip() As String
            Get
                Return sSourceZip
            End Get
            Set(ByVal Value As String)
                sSourceZip = Value
            End Set
        End Property

        Public Property DestinationZip() As String
            Get
                Return sDestinationZip
            End Get
            Set(ByVal Value As String)
                sDestinationZip = Value
            End Set
        End Property

        Public Property SourceCountry() As String
            Get
                Return sSourceCountry
            End Get
            Set(ByVal Value As String)
                sSourceCountry = Value
            End Set
        End Property

        ''' <summary>
        ''' Stored and returned only; no calculation in this class reads the source country code.
        ''' </summary>
        Public Property SourceCountryCode() As Integer
            Get
                Return iSourceCountryCode
            End Get

            Set(ByVal Value As Integer)
                iSourceCountryCode = Value
            End Set
        End Property

        Public Property SourceCountryAbbr() As String
            Get
                Return sSourceCountryAbbr
            End Get
            Set(ByVal Value As String)
                sSourceCountryAbbr = Value
            End Set
        End Property

        ''' <summary>
        ''' Setting the code also refreshes SourceRegionAbbreviation, so the abbreviation follows
        ''' the last code assigned through this property.
        ''' </summary>
        Public Property SourceRegionCode() As Integer
            Get
                Return iSourceRegionCode
            End Get

            Set(ByVal Value As Integer)
                iSourceRegionCode = Value

                ' Any exception from the Region lookup is swallowed and leaves the abbreviation
                ' empty, while the code itself stays stored.
                Try
                    Dim sR As New Region(Value)
                    sSourceRegionAbbreviation = sR.Abbreviation
                    sR = Nothing
                Catch ex As Exception
                    sSourceRegionAbbreviation = ""
                End Try

            End Set
        End Property

        Public ReadOnly Property SourceRegionAbbreviation() As String
            Get
                Return sSourceRegionAbbreviation
            End Get
        End Property

        ''' <summary>
        ''' Feeds the Country element of the international postal request.
        ''' </summary>
        Public Property DesitnationCountry() As String
            Get
                Return sDestinationCountry
            End Get

            Set(ByVal Value As String)
                sDestinationCountry = Value
            End Set
        End Property

        ''' <summary>
        ''' Read by ValidateType only, for the domestic postal checks and its trace line.
        ''' </summary>
        Public Property DestinationCountryCode() As Integer
            Get
                Return iDestinationCountryCode
            End Get

            Set(ByVal Value As Integer)
                iDestinationCountryCode = Value
            End Set
        End Property

        Public Property DestinationCountryAbbr() As String
            Get
                Return sDestinationCountryAbbr
            End Get
            Set(ByVal Value As String)
                sDestinationCountryAbbr = Value
            End Set
        End Property

        Public Property DestinationRegionCode() As Integer
            Get
                Return iDestinationRegionCode
            End Get

            Set(ByVal Value As Integer)
                iDestinationRegionCode = Value

                ' As with the source region, the abbreviation is refreshed on each set and falls
                ' back to empty when the Region lookup throws.
                Try
                    Dim sR As New Region(Value)
                    sDestinationRegionAbbreviation = sR.Abbreviation
                    sR = Nothing
                Catch ex As Exception
                    sDestinationRegionAbbreviation = ""
                End Try

            End Set
        End Property

        Public ReadOnly Property DestinationRegionAbbreviation() As String
            Get
                Return sDestinationRegionAbbreviation
            End Get
        End Property

        ''' <summary>
        ''' Multiplied by the method price in PerItem; no other route reads it.
        ''' </summary>
        Public Property ItemCount() As Integer
            Get
                Return iItemCount
            End Get
            Set(ByVal Value As Integer)
                iItemCount = Value
            End Set
        End Property

        ''' <summary>
        ''' Pounds. The postal routes split it into whole pounds and ounces. The carrier route sends
        ''' it rounded to one decimal and accepts only values above 0 and up to 150.
        ''' </summary>
        Public Property TotalWeight() As Double
            Get
                Return dTotalWeight
            End Get
            Set(ByVal Value As Double)
                dTotalWeight = Value
            End Set
        End Property

        ''' <summary>
        ''' Combined length-and-girth figure supplied by the caller. It is compared, in inches,
        ''' against the 84, 108 and 130 thresholds of ValidateType, the postal Size and the carrier
        ''' OversizePackage flag.
        ''' </summary>
        Public Property TotalLengthXGirth() As Double
            Get
                Return dTotalLengthXGirth
            End Get
            Set(ByVal Value As Double)
                dTotalLengthXGirth = Value
            End Set
        End Property

        Public Property DestinationCity() As String
            Get
                Return sDestinationCity
            End Get
            Set(ByVal Value As String)
                sDestinationCity = Value
            End Set
        End Property

        Public Property TotalLength() As Double
            Get
                Return dTotalLength
            End Get
            Set(ByVal Value As Double)
                dTotalLength = Value
            End Set
        End Property

        Public Property TotalWidth() As Double
            Get
                Return dTotalWidth
            End Get
            Set(ByVal Value As Double)
                dTotalWidth = Value
            End Set
        End Property

        Public Property TotalHeight() As Double
            Get
                Return dTotalHeight
            End Get
            Set(ByVal Value As Double)
                dTotalHeight = Value
            End Set
        End Property

        ''' <summary>
        ''' Filled from the ErrorCode of a carrier response error; see sErrorCode for how long it
        ''' stays.
        ''' </summary>
        Public ReadOnly Property ErrorCode() As String
            Get
                Return sErrorCode
            End Get
        End Property

        ''' <summary>
        ''' Besides carrier error descriptions, it is set to a fixed message when the carrier reply
        ''' has an unexpected root element.
        ''' </summary>
        Public ReadOnly Property ErrorMessage() As String
            Get
                Return sErrorMessage
            End Get
        End Property

        ''' <summary>
        ''' Read only by the type "100" table lookup in Calculate.
        ''' </summary>
        Public Property OrderTotal() As Double
            Get
                Return dOrderTotal
            End Get
            Set(ByVal Value As Double)
                dOrderTotal = Value
            End Set
        End Property

        ''' <summary>
        ''' Puts every field in a known state. IDs and codes start at -1 meaning unset, and strings
        ''' start empty so the Length and Trim calls in the request builders work before any setter
        ''' runs. The source country abbreviation starts at "US".
        ''' </summary>
        Sub New()
            'Set Defaults
            iShipMethodID = -1   'Current Shipping Method
            sShipMethodType = "-1"                    'Current Shipping Type

            ' current shipping method cost
            dPrice = 0
            ' basics about calculating shipping
            sSourceZip = ""               ' from zip
            sDestinationZip = ""          ' destination (customer) zip

            sSourceCountry = ""
            iSourceCountryCode = -1

            sSourceCountryAbbr = "US"

            iSourceRegionCode = -1
            sSourceRegionAbbreviation = ""

            sDestinationCountry = ""           ' destination (customer) country name
            iDestinationCountryCode = -1  ' destination (customer) country code
            sDestinationCountryAbbr = ""

            iDestinationRegionCode = -1
            sDestinationRegionAbbreviation = ""

            sDestinationCity = ""

            ' number of items in the order
            iItemCount = 0
            ' listing of each item and its weight, all compiled into a total weight
            dTotalWeight = 0
            'listing of each item and its dimensions (length, width, height) , all compiled into a total dimension
            dTotalLengthXGirth = 0
            dTotalLength = 0
            dTotalWidth = 0
            dTotalHeight = 0

            'Error Codes
            sErrorCode = ""
            sErrorMessage = ""

            ' order total, used for shipping factors
            dOrderTotal = 0
        End Sub

        ''' <summary>
        ''' Returns True when the ShipMethod record loads, after copying its Type and Price. On
        ''' failure it sets the type to "-1" and the price to -1 and returns False. The ID is stored
        ''' either way, so a later type "100" lookup uses the ID just requested.
        ''' </summary>
        Function Load(ByVal iShipMethID As Integer) As Boolean
            ' Load the shipping method based on the shipping method ID
            ' set the shipping terminal values

            Const ERROR_FREE As Boolean = True
            Dim sMeth As New ShipMethod
            Dim returnVal As Boolean = ERROR_FREE

            If sMeth.Load(iShipMethID) = ERROR_FREE Then
                sShipMethodType = sMeth.Type        'Set Shipping Method Type 
                ' CDbl follows the current culture and throws if Price cannot be converted;
                ' Calculate turns that into an ArgumentException.
                dPrice = CDbl(sMeth.Price) 'Shipping Method Cost
            Else
                sShipMethodType = "-1"              'Error Loading Defaults
                dPrice = -1
                returnVal = Not (ERROR_FREE)
            End If

            iShipMethodID = iShipMethID

            Return returnVal

        End Function


        ''' <summary>
        ''' Returns the charge for the given method, or -1 when the method cannot be priced. Load's
        ''' result is not checked directly: a failed load leaves the type at "-1", which reaches
        ''' Case Else, is not "100", and ends at the final Return -1. Example: method type "2" with
        ''' price 1.5 and ItemCount 4 returns 6.
        ''' </summary>
        Public Function Calculate(ByVal iShipMethID As Integer) As Double
            ' use the shipping terminal data to find the shipping cost of an order

            Const ERROR_FREE As Boolean = True

            ' Any exception that escapes a route is rethrown as an ArgumentException carrying only
            ' the original message, so callers see the text but not the original exception type or
            ' stack.
            Try
                'Load Shipping Method
                Load(iShipMethID)

                '*****************
                'Choose Which Type of Shipping to Use
                '****************
                Select Case sShipMethodType
                    ' The method price is the whole charge, rounded to cents, regardless of weight
                    ' or item count.
                    Case "1" 'Flat Rate
                        Return FlatRate()
                    ' The price is charged once per item, so ItemCount 0 gives 0.
                    Case "2" 'Per Item
                        Return PerItem()
                    ' Postal types only require USPSValid, meaning credentials in application
                    ' state and a weight above zero. The per-service weight, size and country
                    ' limits in ValidateType are not applied on this path, so the postal service's
                    ' reply decides.
                    Case "3" 'USPS EXPRESS 
                        If USPSValid() = ERROR_FREE Then
                            Return USPS_Express()
                        Else
                            Return -1
                        End If
                    Case "4" 'USPS PRIORITY 
                        If USPSValid() = ERROR_FREE Then
                            Return USPS_Priority()
                        Else
                            Return -1
                        End If
                    Case "5" 'USPS PARCEL 
                        If USPSValid() = ERROR_FREE Then
                            Return USPS_Parcel()
                        Else
                            Return -1
                        End If
                    Case "6" 'USPS International
                        If USPSValid() = ERROR_FREE Then
                            Return USPS_International()
                        Else
                            Return -1
                        End If
                    ' Types "7" to "18" each pass a fixed service code to UPSRateRequest. If
                    ' UPSValid fails, the Case ends without a Return and control falls to the
                    ' Return -1 after the Select. Exceptions from the request are traced and
                    ' converted to -1 here, so carrier failures do not reach the outer Catch.
                    Case "7"
                        If UPSValid() = ERROR_FREE Then
                            Try
                                Return UPSRateRequest("01")
                            Catch ex As Exception
                                'Error Occured
                                System.Web.HttpContext.Current.Trace.Write("Error Calculating Shipping: " & ex.Message & " " & ex.Source & " " & ex.StackTrace)
                                Return -1
                            End Try
                        End If
                    Case "8"
                        If UPSValid() = ERROR_FREE Then
                            Try
                                Return UPSRateRequest("02")
                            Catch ex As Exception
                                'Error Occured
                                System.Web.HttpContext.Current.Trace.Write("Error Calculating Shipping: " & ex.Message & " " & ex.Source & " " & ex.StackTrace)
                                Return -1
                            End Try
                        End If
                    Case "9"
                        If UPSValid() = ERROR_FREE Then
                            Try
                                Return UPSRateRequest("03")
                            Catch ex As Exception
                                'Error Occured
                                System.Web.HttpContext.Current.Trace.Write("Error Calculating Shipping: " & ex.Message & " " & ex.Source & " " & ex.StackTrace)
                                Return -1
                            End Try
                        End If
                    Case "10"
                        If UPSValid() = ERROR_FREE Then
                            Try
                                Return UPSRateRequest("07")
                            Catch ex As Exception
                                'Error Occured
                                System.Web.HttpContext.Current.Trace.Write("Error Calculating Shipping: " & ex.Message & " " & ex.Source & " " & ex.StackTrace)
                                Return -1
                            End Try
                        End If
                    Case "11"
                        If UPSValid() = ERROR_FREE Then
                            Try
                                Return UPSRateRequest("08")
                            Catch ex As Exception
                                'Error Occured
                                System.Web.HttpContext.Current.Trace.Write("Error Calculating Shipping: " & ex.Message & " " & ex.Source & " " & ex.StackTrace)
                                Return -1
                            End Try
                        End If
                    Case "12"
                        If UPSValid() = ERROR_FREE Then
                            Try
                                Return UPSRateRequest("11")
                            Catch ex As Exception
                                'Error Occured
                                System.Web.HttpContext.Current.Trace.Write("Error Calculating Shipping: " & ex.Message & " " & ex.Source & " " & ex.StackTrace)
                                Return -1
                            End Try
                        End If
                    Case "13"
                        If UPSValid() = ERROR_FREE Then
                            Try
                                Return UPSRateRequest("12")
                            Catch ex As Exception
                                'Error Occured
                                System.Web.HttpContext.Current.Trace.Write("Error Calculating Shipping: " & ex.Message & " " & ex.Source & " " & ex.StackTrace)
                                Return -1
                            End Try
                        End If
                    Case "14"
                        If UPSValid() = ERROR_FREE Then
                            Try
                                Return UPSRateRequest("13")
                            Catch ex As Exception
                                'Error Occured
                                System.Web.HttpContext.Current.Trace.Write("Error Calculating Shipping: " & ex.Message & " " & ex.Source & " " & ex.StackTrace)
                                Return -1
                            End Try
                        End If
                    Case "15"
                        If UPSValid() = ERROR_FREE Then
                            Try
                                Return UPSRateRequest("14")
                            Catch ex As Exception
                                'Error Occured
                                System.Web.HttpContext.Current.Trace.Write("Error Calculating Shipping: " & ex.Message & " " & ex.Source & " " & ex.StackTrace)
                                Return -1
                            End Try
                        End If
                    Case "16"
                        If UPSValid() = ERROR_FREE Then
                            Try
                                Return UPSRateRequest("54")
                            Catch ex As Exception
                                'Error Occured
                                System.Web.HttpContext.Current.Trace.Write("Error Calculating Shipping: " & ex.Message & " " & ex.Source & " " & ex.StackTrace)
                                Return -1
                            End Try
                        End If
                    Case "17"
                        If UPSValid() = ERROR_FREE Then
                            Try
                                Return UPSRateRequest("59")
                            Catch ex As Exception
                                'Error Occured
                                System.Web.HttpContext.Current.Trace.Write("Error Calculating Shipping: " & ex.Message & " " & ex.Source & " " & ex.StackTrace)
                                Return -1
                            End Try
                        End If
                    Case "18"
                        If UPSValid() = ERROR_FREE Then
                            Try
                                Return UPSRateRequest("65")
                            Catch ex As Exception
                                'Error Occured
                                System.Web.HttpContext.Current.Trace.Write("Error Calculating Shipping: " & ex.Message & " " & ex.Source & " " & ex.StackTrace)
                                Return -1
                            End Try
                        End If
                    ' Any type not listed above lands here. Only "100" is priced, by a data-layer
                    ' lookup keyed on the loaded method ID and the current OrderTotal. Everything
                    ' else, including "-1" from a failed Load, falls through to -1.
                    Case Else
                        'Order Total Range
                        If sShipMethodType = "100" Then

                            Dim sData As New DataProvider()

                            Dim sArray As Double
                            sArray = 0
                            ' The looked-up value is returned as is, without rounding or a -1
                            ' check.
                            sArray = sData.ShipTable_GetChargeLevel(iShipMethodID, dOrderTotal)

                            'Close the data object
                            sData = Nothing
                            Return sArray


                        End If
                End Select

                ' Reached by unknown types and by carrier types whose UPSValid check failed.
                Return -1

            Catch ex As Exception
                Throw New ArgumentException(ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Tells whether a type could apply to the current package without calling any service. It
        ''' starts from True, so types "1", "2", "100" and any unlisted code pass. Example: 20 lb to
        ''' country code 1 fails "4" (over 15 lb) but passes "5" and "6" (70 lb limit), and a length
        ''' and girth of 90 fails "3" (over 84).
        ''' </summary>
        Function ValidateType(ByVal sShipType As String) As Boolean

            Dim returnVal As Boolean = True

            ' The trace output needs HttpContext.Current, so this method throws outside a web
            ' request.
            System.Web.HttpContext.Current.Trace.Write("Shipping Terminal: Validating " & sShipType)
            System.Web.HttpContext.Current.Trace.Write("W=" & dTotalWeight & " L=" & dTotalLengthXGirth)
            System.Web.HttpContext.Current.Trace.Write("C=" & iDestinationCountryCode)

            'Check Weights
            Select Case sShipType
                Case "3" 'USPS EXPRESS 15lb 84in
                    If dTotalWeight > 15 Then returnVal = False
                    If dTotalLengthXGirth > 84 Then returnVal = False
                    ' The domestic types reject any destination country code above 1; the
                    ' international type "6" has no country check.
                    If iDestinationCountryCode > 1 Then returnVal = False
                Case "4" 'USPS PRIORITY 15lb 108in
                    If dTotalWeight > 15 Then returnVal = False
                    If dTotalLengthXGirth > 108 Then returnVal = False
                    If iDestinationCountryCode > 1 Then returnVal = False
                Case "5" 'USPS PARCEL 70lb 130in
                    If dTotalWeight > 70 Then returnVal = False
                    If dTotalLengthXGirth > 130 Then returnVal = False
                    If iDestinationCountryCode > 1 Then returnVal = False
                Case "6" 'USPS INTERNATIONAL 70lb 130in
                    If dTotalWeight > 70 Then returnVal = False
                    If dTotalLengthXGirth > 130 Then returnVal = False
                Case "7"
                    ' Carrier types delegate entirely to UPSValid, which checks credentials and a
                    ' weight above 0 and at most 150, with no size limit.
                    returnVal = UPSValid()
                Case "8"
                    returnVal = UPSValid()
                Case "9"
                    returnVal = UPSValid()
                Case "10"
                    returnVal = UPSValid()
                Case "11"
                    returnVal = UPSValid()
                Case "12"
                    returnVal = UPSValid()
                Case "13"
                    returnVal = UPSValid()
                Case "14"
                    returnVal = UPSValid()
                Case "15"
                    returnVal = UPSValid()
                Case "16"
                    returnVal = UPSValid()
                Case "17"
                    returnVal = UPSValid()
                Case "18"
                    returnVal = UPSValid()
            End Select

            System.Web.HttpContext.Current.Trace.Write("Shipping Terminal: bret=" & returnVal & "<br>")

            Return returnVal

        End Function

        ''' <summary>
        ''' Math.Round to two places uses the default to-even rule on exact midpoints, so a price of
        ''' 4.125 gives 4.12. A failed Load never reaches this method, because its "-1" type is not
        ''' routed here.
        ''' </summary>
        Function FlatRate() As Double
            ' do a flat rate calculation

            Dim bRet As Double = 0

            'Final Calculation
            Try
                'Flat Rate by Order
                bRet = Math.Round(dPrice, 2)

            Catch ex As Exception
                Throw New ArgumentException("Error Calculating Shipping: " & ex.Message)
            End Try

            Return bRet

        End Function

        Function PerItem() As Double
            ' do a per-item shipping rate calculation
            Dim bRet As Double = 0

            'Final Calculation
            Try
                ' Rounding happens after the multiplication. Example: 0.125 times 3 items is
                ' 0.375, which rounds to even as 0.38.
                bRet = Math.Round((dPrice * System.Convert.ToDouble(iItemCount)), 2)

            Catch ex As Exception
                Throw New ArgumentException("Error Calculating Shipping: " & ex.Message)
            End Try

            Return bRet
        End Function

        ''' <summary>
        ''' The three domestic wrappers differ only in the service name passed to USPS_Domestic.
        ''' Each rewraps exceptions with an "Error Calculating Shipping" prefix, which Calculate
        ''' then rewraps again.
        ''' </summary>
        Function USPS_Express() As Double
            Dim dCost As Double = 0
            Try
                dCost = Me.USPS_Domestic("Express")
            Catch ex As Exception
                Throw New ArgumentException("Error Calculating Shipping: " & ex.Message)
            End Try

            Return dCost
        End Function

        Function USPS_Priority() As Double
            Dim dCost As Double = 0
            Try
                dCost = Me.USPS_Domestic("Priority")
            Catch ex As Exception
                Throw New ArgumentException("Error Calculating Shipping: " & ex.Message)
            End Try

            Return dCost
        End Function

        Function USPS_Parcel() As Double
            Dim dCost As Double = 0
            Try
                dCost = Me.USPS_Domestic("Parcel")
            Catch ex As Exception
                Throw New ArgumentException("Error Calculating Shipping: " & ex.Message)
            End Try

            Return dCost
        End Function

        ''' <summary>
        ''' Passes no service name; USPS_Global queries international rates and uses the first
        ''' postage it finds.
        ''' </summary>
        Function USPS_International() As Double
            Dim dCost As Double = 0
            Try
                dCost = Me.USPS_Global()
            Catch ex As Exception
                Throw New ArgumentException("Error Calculating Shipping: " & ex.Message)
            End Try

            Return dCost
        End Function

        ''' <summary>
        ''' Builds a domestic rate request, sends it as a GET query and returns the Postage from the
        ''' reply, or -1 when none is found. XML problems in the reply are traced and give -1, but
        ''' network errors and an unparsable postage value propagate as exceptions.
        ''' </summary>
        Private Function USPS_Domestic(ByVal sService As String) As Double
            ' postage = -1, service for the destination doesn't exist
            Dim bRet As Double = -1


            '******************
            'Domestic USPS Calculate
            '******************

            Dim sURL As String
            Dim bValidateWeight As String = ""
            Dim sTempPostage As String
            Dim dWeightLBS As Double
            Dim iWeightLBS As Int32
            Dim iWeightOZS As Int32
            Dim sContainer As String

            'Validate Weights
            If sService = "Parcel" Then
                ' Machinable is computed only for "Parcel": "True" for 1 to 35 lb inclusive, else
                ' "False". Other services send an empty Machinable element. Example: 0.5 lb gives
                ' "False" and 35 lb gives "True".
                If dTotalWeight > 35 Or dTotalWeight < 1 Then
                    bValidateWeight = "False"
                Else
                    bValidateWeight = "True"
                End If
            End If

            'Validate Container Type
            sContainer = "Oversize"
            ' Size comes from length and girth plus weight: under 84 is Regular, 84 to under 108
            ' with under 15 lb is Large, and anything else is Oversize. Example: 90 at 10 lb is
            ' Large, and 90 at 15 lb is Oversize.
            If dTotalLengthXGirth < 84 Then
                sContainer = "Regular"
            Else
                If dTotalLengthXGirth < 108 And dTotalWeight < 15 Then
                    sContainer = "Large"
                Else
                    sContainer = "Oversize"
                End If
            End If

            'Calculate LBS and OZS
            dWeightLBS = 0
            ' Math.Floor splits the weight into whole pounds and a fraction, and only the fraction
            ' goes through ConvertPoundsToOunces. Example: 3.4 lb sends Pounds 3 plus whatever the
            ' utility returns for 0.4 lb.
            dWeightLBS = Math.Floor(dTotalWeight)
            iWeightLBS = 0
            iWeightLBS = Convert.ToInt32(dWeightLBS)
            iWeightOZS = 0
            iWeightOZS = BV2Utilities.ConvertPoundsToOunces(dTotalWeight - dWeightLBS)

            'Shipping_USPS_Server
            sURL = ""
            ' The server address comes from application state. The request XML is appended
            ' directly after "XML=", so the whole request travels in the query string.
            sURL = CType(HttpContext.Current.Application("Shipping_USPS_Server"), String)
            sURL += "?API=Rate&XML="

            Dim sXML As String = ""

            Dim m_ms As MemoryStream = New MemoryStream()
            ' UTF8Encoding(False) writes no byte-order mark, so the decoded string starts with the
            ' RateRequest element and nothing precedes it in the URL.
            Dim m_writer As XmlTextWriter = New XmlTextWriter(m_ms, New System.Text.UTF8Encoding(False))

            m_writer.WriteStartElement("RateRequest")
            ' Credentials are read again from application state; when reached through Calculate,
            ' USPSValid has already checked they are non-empty.
            m_writer.WriteAttributeString("USERID", CType(HttpContext.Current.Application("Shipping_USPS_Username"), String))
            m_writer.WriteAttributeString("PASSWORD", CType(HttpContext.Current.Application("Shipping_USPS_Password"), String))
            'Start Package
            m_writer.WriteStartElement("Package")
            m_writer.WriteAttributeString("ID", "0")
            m_writer.WriteElementString("Service", sService.Trim)
            m_writer.WriteElementString("ZipOrigination", sSourceZip.Trim)
            m_writer.WriteElementString("ZipDestination", sDestinationZip.Trim)
            m_writer.WriteElementString("Pounds", iWeightLBS.ToString)
            m_writer.WriteElementString("Ounces", iWeightOZS.ToString)
            m_writer.WriteElementString("Container", "None") 'If defined on USPS server must be 'None' 
            m_writer.WriteElementString("Size", sContainer.Trim)
            m_writer.WriteElementString("Machinable", bValidateWeight.Trim) 'True/False
            'End Package
            m_writer.WriteEndElement()
            'End Request
            m_writer.WriteEndElement()

            ' Flush and Close must come before ToArray so every closing tag is in the stream; a
            ' MemoryStream still returns its bytes through ToArray after being closed.
            m_writer.Flush()
            m_writer.Close()

            ' ToArray gives only the bytes written. The Char array is converted to a String
            ' because Option Strict is Off.
            sXML = Encoding.UTF8.GetChars(m_ms.ToArray())

            m_writer = Nothing
            m_ms = Nothing

            'Read Page
            Dim strPage As String
            strPage = ""
            ' There is no exception handling here: a failing request throws out to the
            ' USPS_Express, USPS_Priority or USPS_Parcel wrapper.
            strPage = readHtmlPage(sURL & sXML)

            'Debug
            System.Web.HttpContext.Current.Trace.Write(sURL)
            System.Web.HttpContext.Current.Trace.Write(strPage)

            'Clear Vars
            sTempPostage = ""
            Dim sErrors As String = ""

            'XML 
            Dim elemList As XmlNode
            Dim i, j, k As Integer
            Dim nodeList As XmlNodeList
            Dim nodeRecord As XmlNode

            Try
                Dim m_XmlDoc As XmlDocument
                m_XmlDoc = New XmlDocument()
                ' With no resolver, the parser does not fetch external DTDs or entities named in
                ' the reply.
                m_XmlDoc.XmlResolver = Nothing
                m_XmlDoc.LoadXml(strPage)

                i = 0
                j = 0
                k = 0

                ' A reply whose root is Error carries no postage. Its Source, Number and
                ' Description texts are gathered into sErrors, which is only traced. An element
                ' with no text makes FirstChild Nothing, and the resulting exception lands in the
                ' Catch below.
                If m_XmlDoc.DocumentElement.Name = "Error" Then
                    nodeList = m_XmlDoc.GetElementsByTagName("Error")
                    nodeRecord = nodeList.Item(0)
                    For i = 0 To nodeRecord.ChildNodes.Count - 1
                        elemList = nodeRecord.ChildNodes.Item(i)

                        Select Case elemList.Name
                            Case "Source"
                                sErrors = sErrors + " " & elemList.FirstChild.Value
                            Case "Number"
                                sErrors = sErrors + " " & elemList.FirstChild.Value
                            Case "Description"
                                sErrors = sErrors + " " & elemList.FirstChild.Value
                            Case "HelpFile"
                            Case "HelpContext"
                            Case Else

                        End Select

                    Next

                Else

                    ' Otherwise each Package is scanned: nested Error children add to sErrors, and
                    ' the text of Postage is kept. With several packages or Postage elements, the
                    ' last one read wins.
                    nodeList = m_XmlDoc.GetElementsByTagName("Package")

                    For i = 0 To nodeList.Count - 1
                        nodeRecord = nodeList.Item(i)

                        For j = 0 To nodeRecord.ChildNodes.Count - 1
                            elemList = nodeRecord.ChildNodes.Item(j)

                            'Handle Errors
                            If elemList.Name = "Error" Then
                                For k = 0 To elemList.ChildNodes.Count - 1
                                    Dim elemList2 As XmlNode
                                    elemList2 = elemList.ChildNodes.Item(k)

                                    Select Case elemList2.Name
                                        Case "Source"
                                            sErrors = sErrors + " " & elemList2.FirstChild.Value
                                        Case "Number"
                                            sErrors = sErrors + " " & elemList2.FirstChild.Value
                                        Case "Description"
                                            sErrors = sErrors + " " & elemList2.FirstChild.Value
                                        Case "HelpFile"
                                        Case "HelpContext"
                                        Case Else

                                    End Select

                                Next

                            End If

                            'Determine Purpose
                            Select Case elemList.Name

                                Case "ZipOrigination"
                                Case "ZipDestination"
                                Case "Pounds"
                                Case "Ounces"
                                Case "Zone"
                                Case "Postage"
                                    sTempPostage = elemList.FirstChild.Value
                                Case "RestrictionCodes"
                                Case "RestrictionDescription"
                                Case Else

                            End Select

                        Next
                    Next
                End If

            Catch ex As Exception
                'Error With XML
                HttpContext.Current.Trace.Write("Error With XML: " & ex.Message & " " & ex.Source)
            End Try

            'Debug
            HttpContext.Current.Trace.Write("Postage = " & sTempPostage)
            HttpContext.Current.Trace.Write("Errors = " & sErrors)

            'Return
            If sTempPostage.Length > 0 Then
                ' Parsed with the invariant culture, so a reply such as "12.50" yields 12.5
                ' whatever the server culture. A non-numeric value throws out of the method.
                bRet = System.Convert.ToDouble(sTempPostage, System.Globalization.CultureInfo.InvariantCulture)
            Else
                bRet = -1
            End If

            Return bRet
        End Function

        ''' <summary>
        ''' Same build, send and parse cycle as USPS_Domestic, but against the IntlRate API and with
        ''' only weight, mail type and destination country name; no zips, size or machinable flag
        ''' are sent. Returns the first service postage in the reply, or -1.
        ''' </summary>
        Private Function USPS_Global() As Double
            ' postage = -1, service for the destination doesn't exist
            Dim bRet As Double = -1

            '******************
            'Golbal USPS Calculate
            '******************

            Dim dWeightLBS As Double
            Dim iWeightLBS As Int32
            Dim iWeightOZS As Int32
            Dim Package As Hashtable
            Dim sMailType As String = "Package"

            Dim sURL As String
            Dim sServices As String
            Dim sTempPostage As String
            Dim sErrors As String

            dWeightLBS = 0
            ' The weight is split into pounds and ounces exactly as in the domestic request.
            dWeightLBS = Math.Floor(dTotalWeight)
            iWeightLBS = 0
            iWeightLBS = Convert.ToInt32(dWeightLBS)
            iWeightOZS = 0
            iWeightOZS = BV2Utilities.ConvertPoundsToOunces(dTotalWeight - dWeightLBS)

            'Shipping_USPS_Server
            sURL = ""
            sURL = CType(HttpContext.Current.Application("Shipping_USPS_Server"), String)
            sURL += "?API=IntlRate&XML="

            Dim sXML As String = ""

            Dim m_ms As MemoryStream = New MemoryStream()
            Dim m_writer As XmlTextWriter = New XmlTextWriter(m_ms, New System.Text.UTF8Encoding(False))

            m_writer.WriteStartElement("IntlRateRequest")
            m_writer.WriteAttributeString("USERID", CType(HttpContext.Current.Application("Shipping_USPS_Username"), String))
            m_writer.WriteAttributeString("PASSWORD", CType(HttpContext.Current.Application("Shipping_USPS_Password"), String))
            'Start Package
            m_writer.WriteStartElement("Package")
            m_writer.WriteAttributeString("ID", "0")
            m_writer.WriteElementString("Pounds", iWeightLBS.ToString)
            m_writer.WriteElementString("Ounces", iWeightOZS.ToString)
            m_writer.WriteElementString("MailType", sMailType)
            ' The name is sent as stored apart from trimming; no case change is applied here.
            m_writer.WriteElementString("Country", sDestinationCountry.Trim) 'DestinationCountry in CAPS
            'End Package
            m_writer.WriteEndElement()
            'End Request
            m_writer.WriteEndElement()

            m_writer.Flush()
            m_writer.Close()

            sXML = Encoding.UTF8.GetChars(m_ms.ToArray())

            m_writer = Nothing
            m_ms = Nothing

            'Read Page
            sServices = ""
            ' A failing request throws to USPS_International, as in the domestic route.
            sServices = readHtmlPage(sURL & sXML)

            'Debug
            System.Web.HttpContext.Current.Trace.Write(sURL)
            System.Web.HttpContext.Current.Trace.Write(sServices)

            'Set the Postage
            Package = New Hashtable()

            'Clear Vars
            sTempPostage = ""
            sErrors = ""

            'XML 
            Dim elemList, elemList2 As XmlNode
            Dim i, j, k, l As Integer
            Dim nodeList As XmlNodeList
            Dim nodeRecord As XmlNode

            Try
                Dim m_XmlDoc As XmlDocument
                m_XmlDoc = New XmlDocument()
                m_XmlDoc.XmlResolver = Nothing
                m_XmlDoc.LoadXml(sServices)

                i = 0
                j = 0
                k = 0

                If m_XmlDoc.DocumentElement.Name = "Error" Then
                    nodeList = m_XmlDoc.GetElementsByTagName("Error")
                    nodeRecord = nodeList.Item(0)
                    For i = 0 To nodeRecord.ChildNodes.Count - 1
                        elemList = nodeRecord.ChildNodes.Item(i)

                        Select Case elemList.Name
                            Case "Source"
                                sErrors = sErrors + " " & elemList.FirstChild.Value
                            Case "Number"
                                sErrors = sErrors + " " & elemList.FirstChild.Value
                            Case "Description"
                                sErrors = sErrors + " " & elemList.FirstChild.Value
                            Case "HelpFile"
                            Case "HelpContext"
                            Case Else

                        End Select

                    Next

                Else

                    nodeList = m_XmlDoc.GetElementsByTagName("Package")

                    For i = 0 To nodeList.Count - 1
                        nodeRecord = nodeList.Item(i)

                        For j = 0 To nodeRecord.ChildNodes.Count - 1
                            elemList = nodeRecord.ChildNodes.Item(j)

                            'Handle Errors
                            If elemList.Name = "Error" Then
                                For k = 0 To elemList.ChildNodes.Count - 1
                                    elemList2 = elemList.ChildNodes.Item(k)

                                    Select Case elemList2.Name
                                        Case "Source"
                                            sErrors = sErrors + " " & elemList2.FirstChild.Value
                                        Case "Number"
                                            sErrors = sErrors + " " & elemList2.FirstChild.Value
                                        Case "Description"
                                            sErrors = sErrors + " " & elemList2.FirstChild.Value
                                        Case "HelpFile"
                                        Case "HelpContext"
                                        Case Else

                                    End Select

                                Next

                            End If

                            'Determine Purpose
                            Select Case elemList.Name

                                ' Each Service child's Postage is added under the key
                                ' Package.Count, giving keys 0, 1, 2 in document order. Example:
                                ' three services priced 30, 25 and 40 are stored under keys 0 to
                                ' 2, and key 0, the first listed, becomes the result.
                                Case "Service"
                                    l = 0
                                    For l = 0 To elemList.ChildNodes.Count - 1
                                        elemList2 = elemList.ChildNodes.Item(l)
                                        Select Case elemList2.Name
                                            Case "Postage"
                                                Package.Add(Package.Count, elemList2.FirstChild.Value)
                                        End Select
                                    Next
                                    elemList2 = Nothing

                                Case "ZipDestination"
                                Case "Pounds"
                                Case "Ounces"
                                Case "Zone"
                                ' A Postage directly under Package is ignored in this route; only
                                ' the ones inside Service elements count.
                                Case "Postage"
                                Case "RestrictionCodes"
                                Case "RestrictionDescription"
                                Case Else

                            End Select

                        Next
                    Next
                End If

                ' Only the first service found is returned; the list is not sorted or compared.
                If Package.Count > 0 Then
                    sTempPostage = Package(0)
                End If

            Catch ex As Exception
                'Error With XML
                HttpContext.Current.Trace.Write("Error With XML: " & ex.Message & " " & ex.Source)
            End Try

            'Debug
            HttpContext.Current.Trace.Write("Postage = " & sTempPostage)
            HttpContext.Current.Trace.Write("Errors = " & sErrors)

            'Return
            If sTempPostage.Length > 0 Then
                bRet = System.Convert.ToDouble(sTempPostage, System.Globalization.CultureInfo.InvariantCulture)
            Else
                bRet = -1
            End If

            Return bRet
        End Function

        ''' <summary>
        ''' Performs a plain GET and returns the whole body as text; any web error propagates to the
        ''' caller.
        ''' </summary>
        Private Function readHtmlPage(ByVal url As String) As String
            Dim objRequest As WebRequest = WebRequest.Create(url)
            Dim objResponse As WebResponse = objRequest.GetResponse()
            Dim result As String
            Dim sr As New StreamReader(objResponse.GetResponseStream())
            result += sr.ReadToEnd
            sr.Close()
            Return result
        End Function

        ' ******************************** USPS *****************************************

        Private Function USPSValid() As Boolean
            ' Postal routes are usable only when both postal credentials in application state are
            ' non-empty and the weight is above zero. Missing entries leave the names empty, so
            ' the check fails rather than throwing.
            Dim bRet As Boolean = False
            Dim USERNAME, PASSWORD As String

            USERNAME = ""
            PASSWORD = ""

            If HttpContext.Current.Application("Shipping_USPS_Username") <> Nothing Then
                USERNAME = CType(HttpContext.Current.Application("Shipping_USPS_Username"), String)
            End If
            If HttpContext.Current.Application("Shipping_USPS_Password") <> Nothing Then
                PASSWORD = CType(HttpContext.Current.Application("Shipping_USPS_Password"), String)
            End If

            If USERNAME.Length > 0 And PASSWORD.Length > 0 Then
                bRet = True
            End If

            If dTotalWeight <= 0 Then bRet = False

            Return bRet
        End Function

        ' ********************************** UPS ********************************************

        'Define UPS Constants
        Private Const UPS_ACCESS_KEY As String = "AccessRequest"
        ''' <summary>
        ''' Root element names of the two XML documents posted together in one carrier rate request.
        ''' </summary>
        Private Const UPS_RATE_REQUEST As String = "RatingServiceSelectionRequest"
        ''' <summary>
        ''' Appended straight onto the configured server value with no separator, so that setting
        ''' must already end where the service name goes.
        ''' </summary>
        Private Const USED_UPS_SERVICE As String = "Rate"


        ''' <summary>
        ''' Posts an access document and a rate document for the given service code and returns the
        ''' TotalCharges MonetaryValue, or -1. A weight outside the range above 0 to 150 returns -1
        ''' with no request sent. Errors reported by the carrier are copied to ErrorCode and
        ''' ErrorMessage.
        ''' </summary>
        Private Function UPSRateRequest(ByVal sServiceCode As String) As Double
            'UPS Rate Request
            Dim bRet As Double = -1
            Dim dResponseAmount As String
            Dim sResponseCurrency As String
            Dim sTempPostage As String
            Dim sError As String
            Dim sServer As String
            Dim sXML As String
            Dim sXMLAccess As String

            If dTotalWeight <= 150 And dTotalWeight > 0 Then

                'Global Variables
                sServer = ""
                sServer = CType(HttpContext.Current.Application("Shipping_UPS_Server"), String)
                sServer += USED_UPS_SERVICE

                sXML = ""

                'Access Key
                sXMLAccess = BuildUPSAccessKey()

                'Rate Request
                sXML = sXMLAccess & vbLf

                'Build UPS Rate Request
                sXML += BuildUPSRateRequest(sServiceCode)

                'Send To UPS
                Dim sResult As String
                sResult = ""
                ' The two documents, joined by a line feed, go out as one POST body. Network
                ' failures throw as ArgumentException to the Case in Calculate, which turns them
                ' into -1.
                sResult = readHtmlPage_POST(sServer, sXML)

                'Debug
                HttpContext.Current.Trace.Write(sResult)

                'Read Response
                dResponseAmount = ""
                sResponseCurrency = ""
                sTempPostage = ""
                ' Because this starts at "-1", a reply without a ResponseStatusCode is treated as
                ' a failure.
                sError = "-1"

                Try
                    Dim m_XmlDoc As XmlDocument = New XmlDocument()
                    m_XmlDoc.XmlResolver = Nothing
                    m_XmlDoc.LoadXml(sResult)

                    ' Only direct children of the root are scanned: Response gives the status and
                    ' any Error, and RatedShipment gives the TotalCharges amount and currency. If
                    ' several RatedShipment elements appear, the last amount read is used.
                    If m_XmlDoc.DocumentElement.Name = "RatingServiceSelectionResponse" Then
                        Dim i As Integer = 0
                        Dim j As Integer = 0
                        Dim k As Integer = 0
                        Dim nodeList As XmlNodeList = m_XmlDoc.GetElementsByTagName("RatingServiceSelectionResponse")
                        Dim nodeRecord As XmlNode = nodeList.Item(0)

                        'Break Up Response
                        For i = 0 To nodeRecord.ChildNodes.Count - 1
                            Dim elemList As XmlNode = CType(nodeRecord.ChildNodes.Item(i), XmlNode)
                            Select Case elemList.Name

                                Case "Response"
                                    For j = 0 To elemList.ChildNodes.Count - 1
                                        Dim elemList2 As XmlNode = CType(elemList.ChildNodes.Item(j), XmlNode)
                                        Select Case elemList2.Name

                                            Case "ResponseStatusCode"
                                                sError = elemList2.FirstChild.Value
                                            Case "ResponseStatusDescription"
                                            Case "Error"
                                                'Handle Errors
                                                'Error Code
                                                For k = 0 To elemList2.ChildNodes.Count - 1
                                                    Dim elemList3 As XmlNode = CType(elemList2.ChildNodes.Item(k), XmlNode)
                                                    Select Case elemList3.Name
                                                        Case "ErrorCode"
                                                            sErrorCode = elemList3.FirstChild.Value
                                                        Case "ErrorDescription"
                                                            sErrorMessage = elemList3.FirstChild.Value
                                                        Case "ErrorSeverity"
                                                    End Select
                                                Next
                                        End Select
                                    Next

                                Case "RatedShipment"
                                    For j = 0 To elemList.ChildNodes.Count - 1
                                        Dim elemList2 As XmlNode = CType(elemList.ChildNodes.Item(j), XmlNode)
                                        Select Case elemList2.Name

                                            Case "TotalCharges"
                                                For k = 0 To elemList2.ChildNodes.Count - 1
                                                    Dim elemList3 As XmlNode = CType(elemList2.ChildNodes.Item(k), XmlNode)
                                                    Select Case elemList3.Name

                                                        Case "MonetaryValue"
                                                            dResponseAmount = elemList3.FirstChild.Value
                                                        Case "CurrencyCode"
                                                            sResponseCurrency = elemList3.FirstChild.Value

                                                    End Select
                                                Next

                                        End Select
                                    Next
                            End Select
                        Next

                    Else
                        'Incorrect Response
                        bRet = -1
                        ' This message is set, but the outcome is decided below: sError is still
                        ' "-1", so -1 is returned.
                        sErrorMessage = "Couldn't find valid XML response from server."
                    End If

                Catch ex As Exception
                    HttpContext.Current.Trace.Write("Error Reading Response: " & ex.Message & " " & ex.Source)
                    ' Parse failures are rethrown here; Calculate's per-case Catch converts them
                    ' to -1.
                    Throw New ArgumentException("Error Reading Response: " & ex.Message)
                End Try

                ' A reply is rejected unless its status is exactly "1", even if it carries an
                ' amount. Example: status "0" with MonetaryValue 12.30 returns -1, while status
                ' "1" with "12.30" returns 12.3 through the invariant-culture parse.
                If Not sError = "1" Then
                    'Send Back Negative 1
                    bRet = -1
                Else
                    HttpContext.Current.Trace.Write("Postage = " & dResponseAmount)
                    HttpContext.Current.Trace.Write("Errors = " & sErrorMessage)

                    If dResponseAmount.Length > 0 Then
                        bRet = System.Convert.ToDouble(dResponseAmount, System.Globalization.CultureInfo.InvariantCulture)
                    Else
                        bRet = -1
                    End If
                End If

            Else
                bRet = -1
            End If

            Return bRet
        End Function

        ''' <summary>
        ''' Returns the access document as an indented string with an XML declaration. It holds the
        ''' license number, user ID and password from application state; when reached through
        ''' Calculate, UPSValid has checked they are non-empty.
        ''' </summary>
        Private Function BuildUPSAccessKey() As String
            'Get UPS Access Key Request
            Dim sRet As String = ""
            Dim tWriter As System.IO.StringWriter = New System.IO.StringWriter()
            Dim oWriter As XmlTextWriter = New XmlTextWriter(tWriter)
            oWriter.Formatting = Formatting.Indented
            oWriter.Indentation = 3
            oWriter.WriteStartDocument()

            'Root Node
            oWriter.WriteStartElement(UPS_ACCESS_KEY)

            oWriter.WriteElementString("AccessLicenseNumber", CType(HttpContext.Current.Application("Shipping_UPS_License"), String))
            oWriter.WriteElementString("UserId", CType(HttpContext.Current.Application("Shipping_UPS_Username"), String))
            oWriter.WriteElementString("Password", CType(HttpContext.Current.Application("Shipping_UPS_Password"), String))

            oWriter.WriteEndElement()

            oWriter.WriteEndDocument()
            oWriter.Flush()
            oWriter.Close()
            ' The text is taken from the StringWriter only after the XmlTextWriter is flushed and
            ' closed, so it includes the closing root tag.
            sRet = tWriter.GetStringBuilder.ToString
            oWriter = Nothing

            Return sRet
        End Function

        ''' <summary>
        ''' Builds the rate document from the shared fields: shipper zip and country, destination,
        ''' requested service code, packaging, optional dimensions and weight, and an oversize flag.
        ''' The resulting string is also written to the trace.
        ''' </summary>
        Private Function BuildUPSRateRequest(ByVal sServiceCode As String) As String
            'Get UPS Rate Request
            Dim sRet As String = ""
            Dim tWriter As System.IO.StringWriter = New System.IO.StringWriter()
            Dim oWriter As XmlTextWriter = New XmlTextWriter(tWriter)
            oWriter.Formatting = Formatting.Indented
            oWriter.Indentation = 3
            oWriter.WriteStartDocument()

            'Root Node
            oWriter.WriteStartElement(UPS_RATE_REQUEST)

            'Request
            oWriter.WriteStartElement("Request")
            oWriter.WriteStartElement("TransactionReference")
            oWriter.WriteElementString("CustomerContext", "Rate Request")
            oWriter.WriteElementString("XpciVersion", "1.0001")
            oWriter.WriteEndElement()
            oWriter.WriteElementString("RequestAction", "Rate")
            oWriter.WriteElementString("RequestOption", "Rate")
            oWriter.WriteEndElement()

            oWriter.WriteStartElement("Shipment")
            'Shipper
            oWriter.WriteStartElement("Shipper")
            oWriter.WriteStartElement("Address")
            oWriter.WriteElementString("PostalCode", sSourceZip)
            oWriter.WriteElementString("CountryCode", sSourceCountryAbbr)
            oWriter.WriteEndElement()
            oWriter.WriteEndElement()

            'ShipTo
            oWriter.WriteStartElement("ShipTo")
            oWriter.WriteStartElement("Address")
            ' The destination zip takes priority and the city is sent only when the zip is empty.
            ' If both are empty, the Address holds at most a country code.
            If sDestinationZip.Length > 0 Then
                oWriter.WriteElementString("PostalCode", sDestinationZip)
            Else
                If sDestinationCity.Length > 0 Then
                    oWriter.WriteElementString("City", sDestinationCity)
                End If
            End If
            If sDestinationCountryAbbr.Length > 0 Then
                oWriter.WriteElementString("CountryCode", sDestinationCountryAbbr)
            End If
            oWriter.WriteEndElement()
            oWriter.WriteEndElement()

            'Service
            oWriter.WriteStartElement("Service")
            oWriter.WriteElementString("Code", sServiceCode)
            oWriter.WriteEndElement()

            'Package
            oWriter.WriteStartElement("Package")
            oWriter.WriteStartElement("PackagingType")
            oWriter.WriteElementString("Code", "02")
            oWriter.WriteElementString("Description", "Package")
            oWriter.WriteEndElement()

            'Dimensions
            If dTotalLength > 0 Or dTotalHeight > 0 Or dTotalWidth > 0 Then
                oWriter.WriteStartElement("Dimensions")
                oWriter.WriteStartElement("UnitOfMeasure")
                oWriter.WriteElementString("Code", "IN")
                oWriter.WriteEndElement()
                oWriter.WriteElementString("Length", System.Math.Round(dTotalLength, 2).ToString)
                oWriter.WriteElementString("Width", System.Math.Round(dTotalWidth, 2).ToString)
                oWriter.WriteElementString("Height", System.Math.Round(dTotalHeight, 2).ToString)
                oWriter.WriteEndElement()
            End If


            'PackageWeight
            If dTotalWeight > 0 Then
                oWriter.WriteStartElement("PackageWeight")
                oWriter.WriteStartElement("UnitOfMeasure")
                oWriter.WriteElementString("Code", "LBS")
                oWriter.WriteEndElement()
                oWriter.WriteElementString("Weight", System.Math.Round(dTotalWeight, 1).ToString)
                oWriter.WriteEndElement()
            End If

            'Oversize Package:
            '0=standard
            '1=large
            '2=Oversize
            If dTotalLengthXGirth > 84 Then
                ' The flag is written only above 84, so exactly 84 sends none. Example: 100 at 20
                ' lb gives "1", 100 at 40 lb or 110 at 20 lb gives "2", and 120 at 80 lb gives
                ' "0", as does any size over 84 at 70 lb or more.
                If dTotalLengthXGirth < 108 And dTotalWeight < 30 Then
                    'Large
                    oWriter.WriteElementString("OversizePackage", "1")
                Else
                    'Over 30 Lbs or over Girth 108
                    If dTotalWeight < 70 Then
                        'Oversize
                        oWriter.WriteElementString("OversizePackage", "2")
                    Else
                        'Standard (No Oversize If over 70 lbs)
                        'Other Shipping Providers will take over. 
                        oWriter.WriteElementString("OversizePackage", "0")
                    End If
                End If
            End If

            'End Package
            oWriter.WriteEndElement()

            'End Shipment
            oWriter.WriteEndElement()

            'End Root 
            oWriter.WriteEndElement()

            oWriter.WriteEndDocument()
            oWriter.Flush()
            oWriter.Close()
            sRet = tWriter.GetStringBuilder.ToString

            'View
            HttpContext.Current.Trace.Write("UPS_RateRequest=" & sRet)

            Return sRet
        End Function

        ''' <summary>
        ''' Posts the body bytes to the URL and returns the reply text. Each stage (encoding,
        ''' request setup, sending and reading) rethrows failures as an ArgumentException with its
        ''' own prefix, so the message tells which stage failed.
        ''' </summary>
        Private Function readHtmlPage_POST(ByVal sURL As String, ByVal sPostData As String) As String

            Dim sRtn As String

            Dim bytes() As Byte
            Try
                ' ContentLength below is the byte count in this encoding, which can differ from
                ' the character count for non-ASCII text.
                bytes = System.Text.Encoding.Default.GetBytes(sPostData)
            Catch ex As Exception
                'Missing Required Infor
                Throw New ArgumentException("Setup Bytes Exception: " & ex.Message)
            End Try

            Dim req As HttpWebRequest

            'Check for Erros
            Try
                req = CType(WebRequest.Create(sURL), HttpWebRequest)
                req.Method = "POST"
                ' HttpWebRequest needs ContentLength set before GetRequestStream, and exactly that
                ' many bytes must then be written.
                req.ContentLength = bytes.Length
                HttpContext.Current.Trace.Write("Content Length", req.ContentLength)
                req.ContentType = "application/x-www-form-urlencoded"
            Catch ex As Exception
                HttpContext.Current.Trace.Write("URL=" & sURL)
                HttpContext.Current.Trace.Write("Error: " & ex.Message)
                Throw New ArgumentException("Error Creating Web Request: " & ex.Message)
            End Try

            Try
                Dim dataStream As Stream = req.GetRequestStream
                dataStream.Write(bytes, 0, bytes.Length)
                dataStream.Close()
            Catch ex As Exception
                Throw New ArgumentException("Error Posting Data: " & ex.Message & " " & ex.Source & " " & ex.StackTrace)
            Finally
                'Do Not Do Anything
            End Try

            Dim resp As HttpWebResponse

            Try
                resp = CType(req.GetResponse, HttpWebResponse)

                ' The reader decodes with Encoding.Default unless the reply starts with a
                ' byte-order mark, which then picks the encoding.
                Dim strmReader As New StreamReader(resp.GetResponseStream, Encoding.Default, True)

                sRtn += strmReader.ReadToEnd

                strmReader.Close()
            Catch ex As Exception
                Throw New ArgumentException("Stream Reader Error: " & ex.Message & " " & ex.Source)
            End Try

            System.Web.HttpContext.Current.Trace.Write("Results From HTML Read", sRtn)

            Return sRtn
        End Function

        ''' <summary>
        ''' Carrier routes are usable only when the username, password and license in application
        ''' state are all non-empty and the weight is above 0 and at most 150. Example: 150 lb
        ''' passes, while 150.1 lb fails and writes the trace line below.
        ''' </summary>
        Private Function UPSValid() As Boolean
            Dim bRet As Boolean = False
            Dim USERNAME, PASSWORD, LICENSE As String

            USERNAME = ""
            PASSWORD = ""
            LICENSE = ""

            If HttpContext.Current.Application("Shipping_UPS_Username") <> Nothing Then
                USERNAME = CType(HttpContext.Current.Application("Shipping_UPS_Username"), String)
            End If

            If HttpContext.Current.Application("Shipping_UPS_Password") <> Nothing Then
                PASSWORD = CType(HttpContext.Current.Application("Shipping_UPS_Password"), String)
            End If

            If HttpContext.Current.Application("Shipping_UPS_License") <> Nothing Then
                LICENSE = CType(HttpContext.Current.Application("Shipping_UPS_License"), String)
            End If

            If USERNAME.Length > 0 And PASSWORD.Length > 0 And LICENSE.Length > 0 Then
                bRet = True
            End If

            'Weight Validation
            If dTotalWeight <= 0 Or dTotalWeight > 150 Then
                HttpContext.Current.Trace.Write("Weight Exceeded 150 or less than 0.1 for UPS")
                bRet = False
            End If

            Return bRet
        End Function

    End Class
#End Region

End Namespace
