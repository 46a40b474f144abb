''' <summary>
''' Sets up Direct3D for the default display adapter once, inside the constructor. It wraps that
''' adapter in a single Driver. Then, by the requested CoreCreationType, it picks the hardware
''' device category, a vertex processing mode, the display format that matches the desktop, back
''' buffer and depth formats, and the multisample types both formats accept. The chosen screen and
''' multisample data go to the Core through RaiseScreenSelected, and the height and width the screen
''' object holds afterwards are written back into the selected resolution. Texture format caps are
''' filled last, and callers read the outcome through SelectedDriver and Multisample.
''' </summary>
Friend Class DriverCollection


	''' <summary>
	''' Adapter ordinals, sized by New to a single slot that holds the default adapter; the matching
	''' Driver sits at the same index of DriversVar.
	''' </summary>
	Dim DriversID() As Integer

	''' <summary>
	''' Creation type passed to New; it decides which branch of the Select Case configures the
	''' device, formats and multisampling.
	''' </summary>
	Dim CoreCreationTypeVar As CoreCreationType

	''' <summary>
	''' Drivers built in New; only index 0 is filled, with a Driver for the default adapter.
	''' </summary>
	Dim DriversVar() As Driver  ' DriversCollection
	''' <summary>
	''' Backing field for SelectedDriver. Each Case in New that does not throw sets it to
	''' DriversVar(0) first, and createMultisamples later reads its selected device, display and
	''' formats.
	''' </summary>
	Dim SelectedDriver0 As Driver
	''' <summary>
	''' Does all setup in one pass, and the order of steps matters. The display format and
	''' SelectedResolution formats must be set before the multisample scan, because that scan checks
	''' those two formats. RaiseScreenSelected must run before the height and width are read back.
	''' An unlisted CoreCreationType throws NotSupportedException before any caps are filled.
	''' CreateStencill is only handed to the Driver constructor.
	''' </summary>
	Public Sub New(ByVal CoreCreationType As CoreCreationType, ByVal coreref As Core, ByVal CreateStencill As Boolean)
		CoreCreationTypeVar = CoreCreationType

		' Created here with empty lists so the field is set before any branch runs. All cases
		' except SoftwareHighResolution replace it with the object returned by createMultisamples;
		' SoftwareHighResolution appends to this one.
		Multisample = New MultiSampleInfo
		Multisample.supportedQuality = New List(Of Integer)
		Multisample.Supported = New List(Of Microsoft.DirectX.Direct3D.MultiSampleType)

		' ReDim with an upper bound of 0 gives one-element arrays, so only the default adapter is
		' set up.
		ReDim DriversID(0)
		ReDim DriversVar(0)

		' Ordinal of the adapter Direct3D reports as default; the caps query at the end of New
		' uses the same adapter.
		DriversID(0) = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.Adapter 'DirectX Default Adapter
		' The Driver is built from that ordinal and the stencil flag; every branch below reaches
		' it through DriversVar(0).
		DriversVar(0) = New Driver(DriversID(0), CreateStencill)
		' Filled after the Select Case and passed to FillTexturesFormatCaps, so each branch that
		' completes ends with texture format caps set.
		Dim caps As Microsoft.DirectX.Direct3D.Caps  'Caps Class Variable

		'"Select Drivers"

		Select Case CoreCreationTypeVar
			' Uses hardware vertex processing when reported, plus the first entry of both the
			' supported back buffer list and the supported depth format list.
			Case CoreCreationType.PerformanceLowResolution
				''Compatible 16:9 Change PerformanceLowResolution to 4:3 or more for compatibility
				SelectedDriver0 = DriversVar(0)

				'"Select Default Device"
				SelectedDriver0.SelectedDevice = SelectedDriver0.Item(DeviceCategory.Hardware)

				'Select Vertex processing
				If SelectedDriver0.SelectedDevice.VertexProcessingCapabilities.SupportsHardwareVertexProcessing0 Then
					SelectedDriver0.SelectedDevice.SelectedVertexProcessingType0 = CreateFlags.HardwareVertexProcessing
				Else
					' Debugger.Log only delivers the note when a debugger is attached and
					' listening; the fallback to software processing happens either way.
					Debugger.Log(10, "Not Supported by the Hardware:", "Selected Vertex Processing, Hardware Vertex Processing is not supported by the Hardware.")
					SelectedDriver0.SelectedDevice.SelectedVertexProcessingType0 = CreateFlags.SoftwareVertexProcessing
				End If

				Dim indexDisplaymode As Integer
				Dim LastSupportedScreen As SupportedScreens
				Dim crmode As Microsoft.DirectX.Direct3D.Format

				'Select Display Format
				crmode = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Format
				' Linear search for the first supported display format whose Format equals the
				' desktop's current format; Exit For keeps that first match. If nothing matches,
				' SelectedDisplay0 keeps its earlier value and the lines below work on that.
				For indexDisplaymode = 0 To SelectedDriver0.SelectedDevice.SupportedDisplayFormat.Count - 1
					If SelectedDriver0.SelectedDevice.SupportedDisplayFormat(indexDisplaymode).Format = crmode Then
						SelectedDriver0.SelectedDevice.SelectedDisplay0 = SelectedDriver0.SelectedDevice.SupportedDisplayFormat(indexDisplaymode)
						Exit For
					End If
				Next

				'Select Current Resolution
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.Format = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Format
				' The current resolution mirrors the desktop mode. The desktop format serves as
				' both display and back buffer format, and no depth format is recorded (Unknown).
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.BackBufferFormat = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Format
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.DepthFormat = Microsoft.DirectX.Direct3D.DepthFormat.Unknown
				' Height, width and refresh rate are copied from the desktop mode;
				' SelectedResolution inherits them when it is assigned from CurrentResolution
				' below.
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.Height = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Height
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.Width = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Width
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.RefreshRate = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.RefreshRate

				'Select Resolution
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution = SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution
				' SelectedResolution starts from the current resolution, keeping its size and
				' refresh rate, and then takes the display's own format. Index 0 on the two lists
				' that follow needs each list to hold at least one entry.
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Format = SelectedDriver0.SelectedDevice.SelectedDisplay0.Format
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.BackBufferFormat = SelectedDriver0.SelectedDevice.SelectedDisplay0.SupportedBackBuffFormats(0)
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.DepthFormat = SelectedDriver0.SelectedDevice.SelectedDisplay0.SupportedDepthFormats(0)

				' Must follow the format choices above, since createMultisamples checks the
				' SelectedResolution back buffer and depth formats.
				Multisample = createMultisamples()

				' The arguments are the selected display's height, width and refresh rate,
				' followed by SelectedResolution's height, width and refresh rate. The receiver
				' therefore sees both the display values and the proposed size.
				LastSupportedScreen = New SupportedScreens( _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.Height, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.Width, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.RefreshRate, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Height, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Width, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.RefreshRate)

				' Hands the screen and multisample data to the Core. The next lines copy SelHeight
				' and selWidht back from LastSupportedScreen, so the size applied is whatever that
				' object holds once this call returns.
				coreref.RaiseScreenSelected(LastSupportedScreen, Multisample)
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Height = LastSupportedScreen.SelHeight
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Width = LastSupportedScreen.selWidht
				' Only this branch resets the refresh rate after the call. It ends equal to the
				' desktop rate, which is the value SelectedResolution already took from
				' CurrentResolution.
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.RefreshRate = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.RefreshRate

			' With hardware support this branch uses mixed vertex processing and marks 32-bit
			' indices usable; otherwise it uses software processing and logs nothing. Format and
			' back buffer come from the desktop mode, and the depth format is the last supported
			' one.
			Case CoreCreationType.CurrentDisplayMode 'Window
				''Not Compatible 16:9

				SelectedDriver0 = DriversVar(0)

				'"Select Default Device"
				SelectedDriver0.SelectedDevice = SelectedDriver0.Item(DeviceCategory.Hardware)

				'Select Vertex processing
				If SelectedDriver0.SelectedDevice.VertexProcessingCapabilities.SupportsHardwareVertexProcessing0 Then
					' Mixed processing lets the device run vertex work in either hardware or
					' software; it is only chosen when hardware processing is reported.
					SelectedDriver0.SelectedDevice.SelectedVertexProcessingType0 = CreateFlags.MixedVertexProcessing
					' Set only on the hardware path; on the software path the flag keeps whatever
					' value the device already had.
					SelectedDriver0.SelectedDevice.MiscellaneousCapabilities1.CanUse32BitIndices1 = True
				Else
					SelectedDriver0.SelectedDevice.SelectedVertexProcessingType0 = CreateFlags.SoftwareVertexProcessing
				End If

				Dim indexDisplaymodeb As Integer
				Dim LastSupportedScreen As SupportedScreens
				Dim crmodeb As Microsoft.DirectX.Direct3D.Format

				'Select Display Format
				crmodeb = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Format
				For indexDisplaymodeb = 0 To SelectedDriver0.SelectedDevice.SupportedDisplayFormat.Count - 1
					If SelectedDriver0.SelectedDevice.SupportedDisplayFormat(indexDisplaymodeb).Format = crmodeb Then
						SelectedDriver0.SelectedDevice.SelectedDisplay0 = SelectedDriver0.SelectedDevice.SupportedDisplayFormat(indexDisplaymodeb)
						Exit For
					End If
				Next

				'Select Current Resolution
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.Format = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Format
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.BackBufferFormat = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Format
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.DepthFormat = Microsoft.DirectX.Direct3D.DepthFormat.Unknown
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.Height = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Height
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.Width = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Width
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.RefreshRate = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.RefreshRate

				'Select Resolution
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution = SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution
				' Unlike the other branches, format and back buffer come straight from the desktop
				' mode rather than from the display's lists, so the back buffer matches the
				' desktop format.
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Format = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Format
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.BackBufferFormat = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Format
				' Count - 1 picks the last supported depth format, which needs the list to hold at
				' least one entry.
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.DepthFormat = SelectedDriver0.SelectedDevice.SelectedDisplay0.SupportedDepthFormats(SelectedDriver0.SelectedDevice.SelectedDisplay0.SupportedDepthFormats.Count - 1)


				' Here the multisample types are checked against the desktop back buffer format
				' and the last depth format.
				Multisample = createMultisamples()

				LastSupportedScreen = New SupportedScreens( _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.Height, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.Width, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.RefreshRate, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Height, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Width, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.RefreshRate)

				' After the call only height and width are copied back; the refresh rate stays the
				' desktop rate taken from CurrentResolution.
				coreref.RaiseScreenSelected(LastSupportedScreen, Multisample)
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Height = LastSupportedScreen.SelHeight
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Width = LastSupportedScreen.selWidht

			' Same vertex processing choice as PerformanceLowResolution, but the back buffer and
			' depth formats take the last entry of their lists instead of the first.
			Case CoreCreationType.PerformanceHighResolution
				''Permitidos todos los modos de resolucion Nativos
				SelectedDriver0 = DriversVar(0)

				'"Select Default Device"
				SelectedDriver0.SelectedDevice = SelectedDriver0.Item(DeviceCategory.Hardware)
				'Select Vertex processing
				If SelectedDriver0.SelectedDevice.VertexProcessingCapabilities.SupportsHardwareVertexProcessing0 Then
					SelectedDriver0.SelectedDevice.SelectedVertexProcessingType0 = CreateFlags.HardwareVertexProcessing
				Else
					Debugger.Log(10, "Not Supported by the Hardware:", "Selected Vertex Processing, Hardware Vertex Processing is not supported by the Hardware.")
					SelectedDriver0.SelectedDevice.SelectedVertexProcessingType0 = CreateFlags.SoftwareVertexProcessing
				End If

				Dim indexDisplaymode As Integer
				Dim LastSupportedScreen As SupportedScreens
				Dim crmode As Microsoft.DirectX.Direct3D.Format

				'Select Display Format
				crmode = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Format
				For indexDisplaymode = 0 To SelectedDriver0.SelectedDevice.SupportedDisplayFormat.Count - 1
					If SelectedDriver0.SelectedDevice.SupportedDisplayFormat(indexDisplaymode).Format = crmode Then
						SelectedDriver0.SelectedDevice.SelectedDisplay0 = SelectedDriver0.SelectedDevice.SupportedDisplayFormat(indexDisplaymode)
						Exit For
					End If
				Next

				'Select Current Resolution
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.Format = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Format
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.BackBufferFormat = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Format
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.DepthFormat = Microsoft.DirectX.Direct3D.DepthFormat.Unknown
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.Height = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Height
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.Width = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Width
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.RefreshRate = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.RefreshRate

				'Select Resolution
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution = SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution

				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Format = SelectedDriver0.SelectedDevice.SelectedDisplay0.Format
				' Count - 1 selects the last back buffer format, whereas the low resolution
				' branches take index 0.
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.BackBufferFormat = SelectedDriver0.SelectedDevice.SelectedDisplay0.SupportedBackBuffFormats(SelectedDriver0.SelectedDevice.SelectedDisplay0.SupportedBackBuffFormats.Count - 1)
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.DepthFormat = SelectedDriver0.SelectedDevice.SelectedDisplay0.SupportedDepthFormats(SelectedDriver0.SelectedDevice.SelectedDisplay0.SupportedDepthFormats.Count - 1)

				' Runs after both format choices, so the scan checks the last back buffer and
				' depth formats.
				Multisample = createMultisamples()

				LastSupportedScreen = New SupportedScreens( _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.Height, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.Width, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.RefreshRate, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Height, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Width, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.RefreshRate)

				coreref.RaiseScreenSelected(LastSupportedScreen, Multisample)
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Height = LastSupportedScreen.SelHeight
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Width = LastSupportedScreen.selWidht

			' Always uses software vertex processing and the last back buffer and depth formats.
			' It scans multisample types inline rather than calling createMultisamples.
			Case CoreCreationType.SoftwareHighResolution
				''Permitidos todos los modos de resolucion Nativos
				SelectedDriver0 = DriversVar(0)

				'"Select Default Device"
				SelectedDriver0.SelectedDevice = SelectedDriver0.Item(DeviceCategory.Hardware)

				'Select Vertex process
				SelectedDriver0.SelectedDevice.SelectedVertexProcessingType0 = CreateFlags.SoftwareVertexProcessing

				Dim indexDisplaymode As Integer
				Dim LastSupportedScreen As SupportedScreens
				Dim crmode As Microsoft.DirectX.Direct3D.Format
				' quality and depthquality receive the quality counts that the back buffer check
				' and the depth check write into their last argument.
				Dim quality As Integer
				Dim result As Integer
				Dim depthquality As Integer

				'Select Display Format
				crmode = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Format
				For indexDisplaymode = 0 To SelectedDriver0.SelectedDevice.SupportedDisplayFormat.Count - 1
					If SelectedDriver0.SelectedDevice.SupportedDisplayFormat(indexDisplaymode).Format = crmode Then
						SelectedDriver0.SelectedDevice.SelectedDisplay0 = SelectedDriver0.SelectedDevice.SupportedDisplayFormat(indexDisplaymode)
						Exit For
					End If
				Next

				'Select Current Resolution
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.Format = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Format
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.BackBufferFormat = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Format
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.DepthFormat = Microsoft.DirectX.Direct3D.DepthFormat.Unknown
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.Height = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Height
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.Width = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Width
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.RefreshRate = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.RefreshRate

				'Select Resolution
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution = SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Format = SelectedDriver0.SelectedDevice.SelectedDisplay0.Format
				' Last entry of each list, as in PerformanceHighResolution.
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.BackBufferFormat = SelectedDriver0.SelectedDevice.SelectedDisplay0.SupportedBackBuffFormats(SelectedDriver0.SelectedDevice.SelectedDisplay0.SupportedBackBuffFormats.Count - 1)
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.DepthFormat = SelectedDriver0.SelectedDevice.SelectedDisplay0.SupportedDepthFormats(SelectedDriver0.SelectedDevice.SelectedDisplay0.SupportedDepthFormats.Count - 1)

				' Unlike createMultisamples, this loop adds to the Multisample object made at the
				' start of New. It checks the back buffer and depth formats, and supportedQuality
				' gets the highest quality index both accept.
				For i As Microsoft.DirectX.Direct3D.MultiSampleType = 0 To 16
					' And, not AndAlso, runs both checks on every pass. Worked example: counts of
					' 3 and 2 store Max(Min(3,2),1)-1 = 1, and if either count is 0 the stored
					' value is Max(0,1)-1 = 0. Because the loop rises from 0 to 16, MaxMultisample
					' and MultySampleType end at the highest accepted type, and MaxQuality at that
					' type's back buffer count.
					If Microsoft.DirectX.Direct3D.Manager.CheckDeviceMultiSampleType(SelectedDriver0.DriverID, SelectedDriver0.SelectedDeviceType.Type, SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.BackBufferFormat, True, i, result, quality) = True And Microsoft.DirectX.Direct3D.Manager.CheckDeviceMultiSampleType(SelectedDriver0.DriverID, SelectedDriver0.SelectedDeviceType.Type, SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.DepthFormat, True, i, result, depthquality) = True Then
						' Supported and supportedQuality grow in step, so index k of each list
						' refers to the same type.
						Multisample.Supported.Add(i)
						Multisample.supportedQuality.Add(Math.Max(Math.Min(quality, depthquality), 1) - 1)
						Multisample.MaxMultisample = i
						Multisample.MultySampleType = i
						Multisample.MaxQuality = quality
						Multisample.MultisampleQuality1 = quality

					Else
						' Rejected types are only logged and left out of Supported, so its entries
						' need not be consecutive.
						Debugger.Log(1, "Multi Sample Type Not Supported:", i.ToString + vbCrLf)
					End If
				Next



				LastSupportedScreen = New SupportedScreens( _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.Height, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.Width, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.RefreshRate, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Height, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Width, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.RefreshRate)


				' The height and width the screen object holds after the call become the selected
				' size, as in the other branches.
				coreref.RaiseScreenSelected(LastSupportedScreen, Multisample)
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Height = LastSupportedScreen.SelHeight
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Width = LastSupportedScreen.selWidht


			' Software vertex processing with the first back buffer and depth formats; apart from
			' the vertex processing choice it matches PerformanceLowResolution.
			Case CoreCreationType.SoftwareLowResolution
				''Compatibles Todos los modos de resolucion
				SelectedDriver0 = DriversVar(0)
				'"Select Default Device"
				SelectedDriver0.SelectedDevice = SelectedDriver0.Item(DeviceCategory.Hardware)

				'Select Vertex process
				SelectedDriver0.SelectedDevice.SelectedVertexProcessingType0 = CreateFlags.SoftwareVertexProcessing



				Dim indexDisplaymode As Integer
				Dim LastSupportedScreen As SupportedScreens
				Dim crmode As Microsoft.DirectX.Direct3D.Format

				'Select Display Format
				crmode = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Format
				For indexDisplaymode = 0 To SelectedDriver0.SelectedDevice.SupportedDisplayFormat.Count - 1
					If SelectedDriver0.SelectedDevice.SupportedDisplayFormat(indexDisplaymode).Format = crmode Then
						SelectedDriver0.SelectedDevice.SelectedDisplay0 = SelectedDriver0.SelectedDevice.SupportedDisplayFormat(indexDisplaymode)
						Exit For
					End If
				Next

				'Select Current Resolution
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.Format = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Format
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.BackBufferFormat = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Format
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.DepthFormat = Microsoft.DirectX.Direct3D.DepthFormat.Unknown
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.Height = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Height
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.Width = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Width
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.RefreshRate = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.RefreshRate

				'Select Resolution
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution = SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Format = SelectedDriver0.SelectedDevice.SelectedDisplay0.Format
				' Index 0 of each list, so both lists must hold at least one entry.
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.BackBufferFormat = SelectedDriver0.SelectedDevice.SelectedDisplay0.SupportedBackBuffFormats(0)
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.DepthFormat = SelectedDriver0.SelectedDevice.SelectedDisplay0.SupportedDepthFormats(0)

				Multisample = createMultisamples()


				LastSupportedScreen = New SupportedScreens( _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.Height, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.Width, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.RefreshRate, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Height, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Width, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.RefreshRate)


				coreref.RaiseScreenSelected(LastSupportedScreen, Multisample)
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Height = LastSupportedScreen.SelHeight
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Width = LastSupportedScreen.selWidht


			' Hardware vertex processing, with PureDevice added when that is also supported, and
			' the last back buffer and depth formats.
			Case CoreCreationType.PureDeviceHighResolution
				'Compatible con todos los modos de resolucion
				SelectedDriver0 = DriversVar(0)

				'"Select Default Device"
				SelectedDriver0.SelectedDevice = SelectedDriver0.Item(DeviceCategory.Hardware)

				'Select Vertex processing Hardware
				If SelectedDriver0.SelectedDevice.VertexProcessingCapabilities.SupportsHardwareVertexProcessing0 Then
					SelectedDriver0.SelectedDevice.SelectedVertexProcessingType0 = CreateFlags.HardwareVertexProcessing
					If SelectedDriver0.SelectedDevice.VertexProcessingCapabilities.SupportsPureHardwareVertexProcessing Then
						' Or combines the flags, so the device gets both HardwareVertexProcessing
						' and PureDevice.
						SelectedDriver0.SelectedDevice.SelectedVertexProcessingType0 = SelectedDriver0.SelectedDevice.SelectedVertexProcessingType0 Or CreateFlags.PureDevice
					End If

				Else
					' Without hardware vertex processing the branch uses software processing, and
					' the PureDevice flag is not added.
					SelectedDriver0.SelectedDevice.SelectedVertexProcessingType0 = CreateFlags.SoftwareVertexProcessing
					Debugger.Log(10, "Not Supported by the Hardware:", "Selected Vertex Processing, Pure Device Vertex Processing is not supported by the Hardware.")
				End If


				Dim indexDisplaymode As Integer
				Dim LastSupportedScreen As SupportedScreens
				Dim crmode As Microsoft.DirectX.Direct3D.Format

				'Select Display Format
				crmode = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Format
				For indexDisplaymode = 0 To SelectedDriver0.SelectedDevice.SupportedDisplayFormat.Count - 1
					If SelectedDriver0.SelectedDevice.SupportedDisplayFormat(indexDisplaymode).Format = crmode Then
						SelectedDriver0.SelectedDevice.SelectedDisplay0 = SelectedDriver0.SelectedDevice.SupportedDisplayFormat(indexDisplaymode)
						Exit For
					End If
				Next

				'Select Current Resolution
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.Format = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Format
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.BackBufferFormat = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Format
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.DepthFormat = Microsoft.DirectX.Direct3D.DepthFormat.Unknown
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.Height = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Height
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.Width = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Width
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.RefreshRate = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.RefreshRate

				'Select Resolution
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution = SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Format = SelectedDriver0.SelectedDevice.SelectedDisplay0.Format
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.BackBufferFormat = SelectedDriver0.SelectedDevice.SelectedDisplay0.SupportedBackBuffFormats(SelectedDriver0.SelectedDevice.SelectedDisplay0.SupportedBackBuffFormats.Count - 1)
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.DepthFormat = SelectedDriver0.SelectedDevice.SelectedDisplay0.SupportedDepthFormats(SelectedDriver0.SelectedDevice.SelectedDisplay0.SupportedDepthFormats.Count - 1)

				Multisample = createMultisamples()

				LastSupportedScreen = New SupportedScreens( _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.Height, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.Width, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.RefreshRate, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Height, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Width, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.RefreshRate)

				coreref.RaiseScreenSelected(LastSupportedScreen, Multisample)
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Height = LastSupportedScreen.SelHeight
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Width = LastSupportedScreen.selWidht

			' Same vertex processing as PureDeviceHighResolution, but with the first back buffer
			' and depth formats.
			Case CoreCreationType.PureDeviceLowResolution
				'Compatible con todos los modos de resolucion
				SelectedDriver0 = DriversVar(0)

				'"Select Default Device"
				SelectedDriver0.SelectedDevice = SelectedDriver0.Item(DeviceCategory.Hardware)

				'Select Vertex processing Hardware
				If SelectedDriver0.SelectedDevice.VertexProcessingCapabilities.SupportsHardwareVertexProcessing0 Then
					SelectedDriver0.SelectedDevice.SelectedVertexProcessingType0 = CreateFlags.HardwareVertexProcessing
					If SelectedDriver0.SelectedDevice.VertexProcessingCapabilities.SupportsPureHardwareVertexProcessing Then
						SelectedDriver0.SelectedDevice.SelectedVertexProcessingType0 = SelectedDriver0.SelectedDevice.SelectedVertexProcessingType0 Or CreateFlags.PureDevice
					End If

				Else
					Debugger.Log(10, "Not Supported by the Hardware:", "Selected Vertex Processing, Pure Device Vertex Processing is not supported by the Hardware.")
					SelectedDriver0.SelectedDevice.SelectedVertexProcessingType0 = CreateFlags.SoftwareVertexProcessing
				End If


				Dim indexDisplaymode As Integer
				Dim LastSupportedScreen As SupportedScreens
				Dim crmode As Microsoft.DirectX.Direct3D.Format

				'Select Display Format
				crmode = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Format
				For indexDisplaymode = 0 To SelectedDriver0.SelectedDevice.SupportedDisplayFormat.Count - 1
					If SelectedDriver0.SelectedDevice.SupportedDisplayFormat(indexDisplaymode).Format = crmode Then
						SelectedDriver0.SelectedDevice.SelectedDisplay0 = SelectedDriver0.SelectedDevice.SupportedDisplayFormat(indexDisplaymode)
						Exit For
					End If
				Next

				'Select Current Resolution
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.Format = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Format
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.BackBufferFormat = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Format
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.DepthFormat = Microsoft.DirectX.Direct3D.DepthFormat.Unknown
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.Height = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Height
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.Width = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.Width
				SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution.RefreshRate = Microsoft.DirectX.Direct3D.Manager.Adapters.Default.CurrentDisplayMode.RefreshRate

				'Select Resolution
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution = SelectedDriver0.SelectedDevice.SelectedDisplay0.CurrentResolution
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Format = SelectedDriver0.SelectedDevice.SelectedDisplay0.Format
				' First entries, as in the other low resolution cases; both lists must be
				' non-empty.
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.BackBufferFormat = SelectedDriver0.SelectedDevice.SelectedDisplay0.SupportedBackBuffFormats(0)
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.DepthFormat = SelectedDriver0.SelectedDevice.SelectedDisplay0.SupportedDepthFormats(0)

				Multisample = createMultisamples()

				LastSupportedScreen = New SupportedScreens( _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.Height, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.Width, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.RefreshRate, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Height, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Width, _
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.RefreshRate)

				coreref.RaiseScreenSelected(LastSupportedScreen, Multisample)
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Height = LastSupportedScreen.SelHeight
				SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.Width = LastSupportedScreen.selWidht


			' Any other CoreCreationType value throws here, so New does not complete without a
			' selected driver.
			Case Else
				Throw New NotSupportedException("Core Creation Type not supported in Window Applications")
		End Select

		' Caps come from the default adapter's hardware device type whichever branch ran, and are
		' handed to the selected device to fill its texture format caps.
		caps = Microsoft.DirectX.Direct3D.Manager.GetDeviceCaps(Microsoft.DirectX.Direct3D.Manager.Adapters.Default.Adapter, Microsoft.DirectX.Direct3D.DeviceType.Hardware)
		SelectedDriver0.SelectedDevice.FillTexturesFormatCaps(caps)

	End Sub


	''' <summary>
	''' Scans the MultiSampleType values 0 to 16 and returns a new MultiSampleInfo listing the types
	''' the adapter accepts in windowed mode. Each type must pass for both the selected back buffer
	''' format and the selected depth format of SelectedDriver0, so those must be set before the
	''' call. Supported and supportedQuality grow together. Since the loop ascends, MaxMultisample
	''' and MultySampleType end on the highest accepted type.
	''' </summary>
	Private Function createMultisamples() As MultiSampleInfo
		Dim depthqualicoty As Integer
		Dim i As Microsoft.DirectX.Direct3D.MultiSampleType
		Dim creareacion As MultiSampleInfo

		creareacion = New MultiSampleInfo
		creareacion.Supported = New List(Of Microsoft.DirectX.Direct3D.MultiSampleType)
		creareacion.supportedQuality = New List(Of Integer)

		For i = 0 To 16

			' Declared with = 0 inside the loop, so each type starts with this count at zero.
			Dim multisampletypedepthqualicoty As Integer = 0

			Dim quality0 As Integer
			Dim depthqualicoty0 As Integer

			' depthqualicoty is declared outside the loop, so it is reset here for each type.
			depthqualicoty = 0


			' The last argument of each check receives the quality count:
			' multisampletypedepthqualicoty for the back buffer and depthqualicoty for the depth
			' format. And, not AndAlso, runs both checks on every pass.
			If Microsoft.DirectX.Direct3D.Manager.CheckDeviceMultiSampleType(SelectedDriver0.DriverID, SelectedDriver0.SelectedDeviceType.Type, SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.BackBufferFormat, True, i, quality0, multisampletypedepthqualicoty) = True And Microsoft.DirectX.Direct3D.Manager.CheckDeviceMultiSampleType(SelectedDriver0.DriverID, SelectedDriver0.SelectedDeviceType.Type, SelectedDriver0.SelectedDevice.SelectedDisplay0.SelectedResolution.DepthFormat, True, i, depthqualicoty0, depthqualicoty) = True Then
				'if backbuff fails the depth thread fails Too
				If multisampletypedepthqualicoty = 0 Or depthqualicoty = 0 Then
					' If either count is 0, both become 1, so the stored quality index is 0 and
					' MaxQuality is 1. Example: counts 4 and 0 become 1 and 1 and store 0, while
					' counts 4 and 2 stay as they are and store Min(4,2)-1 = 1 with MaxQuality 4.
					multisampletypedepthqualicoty = 1
					depthqualicoty = 1
				End If

				creareacion.Supported.Add(i)
				' Quality levels are numbered from 0, so the highest index both formats share is
				' the smaller count minus 1.
				creareacion.supportedQuality.Add(Math.Min(multisampletypedepthqualicoty, depthqualicoty) - 1)
				creareacion.MaxMultisample = i
				creareacion.MultySampleType = i
				' MaxQuality and MultisampleQuality1 take the back buffer count rather than the
				' smaller of the two, and end with the value for the last accepted type.
				creareacion.MaxQuality = multisampletypedepthqualicoty
				creareacion.MultisampleQuality1 = multisampletypedepthqualicoty

			Else
				' The message only reaches an attached debugger; the type is left out of
				' Supported.
				Debugger.Log(1, "Multi Sample Type Not Supported:", i.ToString + vbCrLf)
			End If

		Next


		Return creareacion
	End Function

	''' <summary>
	''' Returns the driver chosen in New; each branch that does not throw sets it to DriversVar(0).
	''' </summary>
	Public ReadOnly Property SelectedDriver() As Driver
		Get
			If SelectedDriver0 Is Nothing Then Return Nothing
			Return SelectedDriver0
		End Get
	End Property

	''' <summary>
	''' Multisample results for the selected formats, passed to the Core through RaiseScreenSelected
	''' and visible inside the assembly as Friend. All cases except SoftwareHighResolution replace
	''' it with the result of createMultisamples; SoftwareHighResolution appends to it.
	''' </summary>
	Friend Multisample As MultiSampleInfo

End Class
