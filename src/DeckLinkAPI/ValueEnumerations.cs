using System.Runtime.InteropServices;

namespace DeckLinkAPI
{
	/* enum _BMDDeckLinkAttributeID */

	[TypeIdentifierAttribute("d864517a-edd5-466d-867d-c819f1c052bb", "DeckLinkAPI._BMDDeckLinkAttributeID")]
	public enum _BMDDeckLinkAttributeID
	{
		/// <summary>
		/// Each ID packs four ASCII characters into an int, first character in the top byte: 'keyi'
		/// is 0x6b,0x65,0x79,0x69, giving 0x6b657969. Every first byte is below 0x80, so each hex
		/// literal fits in int. A code starting at 0x80 or above would be a uint literal and would
		/// not convert to this enum. The TypeIdentifier scope and name tie this enum to its COM
		/// library counterpart, so changing a value changes the number passed across interop.
		/// </summary>
		BMDDeckLinkSupportsInternalKeying                     = 0x6b657969, /* 'keyi' -- flag */
		BMDDeckLinkSupportsExternalKeying                     = 0x6b657965, /* 'keye' -- flag */
		BMDDeckLinkSupportsInputFormatDetection               = 0x696e6664, /* 'infd' -- flag */
		BMDDeckLinkHasReferenceInput                          = 0x6872696e, /* 'hrin' -- flag */
		BMDDeckLinkHasSerialPort                              = 0x68737074, /* 'hspt' -- flag */
		BMDDeckLinkHasAnalogVideoOutputGain                   = 0x61766f67, /* 'avog' -- flag */
		BMDDeckLinkCanOnlyAdjustOverallVideoOutputGain        = 0x6f766f67, /* 'ovog' -- flag */
		BMDDeckLinkHasVideoInputAntiAliasingFilter            = 0x6161666c, /* 'aafl' -- flag */
		/// <summary>
		/// The same number, 'byps', is also bmdDeckLinkConfigBypass in _BMDDeckLinkConfigurationID.
		/// The two enums are still distinct types, so passing one where the other is expected needs
		/// an explicit cast.
		/// </summary>
		BMDDeckLinkHasBypass                                  = 0x62797073, /* 'byps' -- flag */
		BMDDeckLinkSupportsClockTimingAdjustment              = 0x63746164, /* 'ctad' -- flag */
		BMDDeckLinkSupportsFullFrameReferenceInputTimingOffset = 0x6672696e, /* 'frin' -- flag */
		BMDDeckLinkSupportsSMPTELevelAOutput                  = 0x6c766c61, /* 'lvla' -- flag */
		BMDDeckLinkHasAllAnalogOutputConnectionsActive        = 0x61616f61, /* 'aaoa' -- flag */
		BMDDeckLinkSupportsAutoSwitchingPPsFOnInput           = 0x61707366, /* 'apsf' -- flag */
		BMDDeckLinkSupportsUltraScope                         = 0x756c7472, /* 'ultr' -- flag */
		BMDDeckLinkSupportsDualLinkSDI                        = 0x73646c73, /* 'sdls' -- flag */
		BMDDeckLinkSupportsQuadLinkSDI                        = 0x73716c73, /* 'sqls' -- flag */
		BMDDeckLinkSupportsIdleOutput                         = 0x69646f75, /* 'idou' -- flag */
		/// <summary>
		/// Case matters in these codes: the final 'Y' is 0x59, whereas 'vioy' would be 0x76696f79,
		/// a different ID.
		/// </summary>
		BMDDeckLinkVANCRequires10BitYUVVideoFrames            = 0x76696f59, /* 'vioY' -- flag */
		BMDDeckLinkHasLTCTimecodeInput                        = 0x686c7463, /* 'hltc' -- flag */
		BMDDeckLinkSupportsAudioMixing                        = 0x73616d78, /* 'samx' -- flag */
		BMDDeckLinkSupportsHDRMetadata                        = 0x6864726d, /* 'hdrm' -- flag */
		BMDDeckLinkSupportsAdvancedVideoOutputConversions     = 0x61766f63, /* 'avoc' -- flag */
		BMDDeckLinkSupportsColorspaceMetadata                 = 0x636d6574, /* 'cmet' -- flag */
		BMDDeckLinkSupportsHDMITimecode                       = 0x6874696d, /* 'htim' -- flag */
		/// <summary>
		/// The code is all uppercase ('H' = 0x48), so the value starts with 0x48 rather than a
		/// lowercase byte.
		/// </summary>
		BMDDeckLinkSupportsHighFrameRateTimecode              = 0x48465254, /* 'HFRT' -- flag */
		BMDDeckLinkSupportsHardwareLetterbox                  = 0x68776c62, /* 'hwlb' -- flag */
		BMDDeckLinkSupportsHardwarePillarbox                  = 0x68777062, /* 'hwpb' -- flag */
		BMDDeckLinkSupportsSynchronizeToCaptureGroup          = 0x73746367, /* 'stcg' -- flag */
		BMDDeckLinkSupportsSynchronizeToPlaybackGroup         = 0x73747067, /* 'stpg' -- flag */
		BMDDeckLinkLowProfile                                 = 0x6c6f7770, /* 'lowp' -- flag */
		/// <summary>
		/// From here the tag after the code changes from flag to int. The tag names the kind of
		/// value stored under the ID, while the ID itself stays an int.
		/// </summary>
		BMDDeckLinkMaximumAudioChannels                       = 0x6d616368, /* 'mach' -- int   */
		BMDDeckLinkMaximumAnalogAudioInputChannels            = 0x69616368, /* 'iach' -- int   */
		BMDDeckLinkMaximumAnalogAudioOutputChannels           = 0x61616368, /* 'aach' -- int   */
		BMDDeckLinkNumberOfSubDevices                         = 0x6e736264, /* 'nsbd' -- int   */
		BMDDeckLinkSubDeviceIndex                             = 0x73756269, /* 'subi' -- int   */
		BMDDeckLinkPersistentID                               = 0x70656964, /* 'peid' -- int   */
		BMDDeckLinkDeviceGroupID                              = 0x64676964, /* 'dgid' -- int   */
		BMDDeckLinkTopologicalID                              = 0x746f6964, /* 'toid' -- int   */
		BMDDeckLinkVideoOutputConnections                     = 0x766f636e, /* 'vocn' -- int   */
		BMDDeckLinkVideoInputConnections                      = 0x7669636e, /* 'vicn' -- int   */
		BMDDeckLinkAudioOutputConnections                     = 0x616f636e, /* 'aocn' -- int   */
		BMDDeckLinkAudioInputConnections                      = 0x6169636e, /* 'aicn' -- int   */
		BMDDeckLinkDeviceSerialIsLoopedBack                   = 0x6c6f6f70, /* 'loop' -- flag */
		BMDDeckLinkSupportsOutputConversion                   = 0x736f636e, /* 'socn' -- flag */
		BMDDeckLinkVideoIOSupport                             = 0x76696f73, /* 'vios' -- int */
		BMDDeckLinkDeckControlConnections                     = 0x6463636e, /* 'dccn' -- int */
		/// <summary>
		/// The int read under this ID is a member of another enum, so cast it to
		/// _BMDDeviceInterface rather than treating it as a count.
		/// </summary>
		BMDDeckLinkDeviceInterface                            = 0x64627573, /* 'dbus' -- int (see _BMDDeviceInterface for values) */
		BMDDeckLinkAudioInputRCAChannelCount                  = 0x61697263, /* 'airc' -- int */
		BMDDeckLinkAudioInputXLRChannelCount                  = 0x61697863, /* 'aixc' -- int */
		BMDDeckLinkAudioOutputRCAChannelCount                 = 0x616f7263, /* 'aorc' -- int */
		BMDDeckLinkAudioOutputXLRChannelCount                 = 0x616f7863, /* 'aoxc' -- int */
		BMDDeckLinkProfileID                                  = 0x70726964, /* 'prid' -- int (see _BMDProfileID for values) */
		BMDDeckLinkParentPCIBridgeBusNumber                   = 0x7070626e, /* 'ppbn' -- int */
		BMDDeckLinkDuplex                                     = 0x64757078, /* 'dupx' -- int (see _BMDDuplexMode for values) */
		BMDDeckLinkMinimumPrerollFrames                       = 0x6d707266, /* 'mprf' -- int */
		BMDDeckLinkSupportedDynamicRange                      = 0x73756472, /* 'sudr' -- int */
		BMDDeckLinkVideoInputGainMinimum                      = 0x7669676d, /* 'vigm' -- int */
		BMDDeckLinkVideoInputGainMaximum                      = 0x76696778, /* 'vigx' -- int */
		BMDDeckLinkVideoOutputGainMinimum                     = 0x766f676d, /* 'vogm' -- int */
		BMDDeckLinkVideoOutputGainMaximum                     = 0x766f6778, /* 'vogx' -- int */
		BMDDeckLinkMicrophoneInputGainMinimum                 = 0x6d69676d, /* 'migm' -- int */
		BMDDeckLinkMicrophoneInputGainMaximum                 = 0x6d696778, /* 'migx' -- int */
		/// <summary>
		/// The remaining IDs are tagged string, so they must not be read as numbers.
		/// </summary>
		BMDDeckLinkSerialPortDeviceName                       = 0x736c706e, /* 'slpn' -- string */
		BMDDeckLinkVendorName                                 = 0x766e6472, /* 'vndr' -- string */
		BMDDeckLinkDisplayName                                = 0x6473706e, /* 'dspn' -- string */
		BMDDeckLinkModelName                                  = 0x6d646c6e, /* 'mdln' -- string */
		BMDDeckLinkDeviceHandle                               = 0x64657668, /* 'devh' -- string */
	}

	/* enum _BMDDeckLinkConfigurationID */

	[TypeIdentifierAttribute("d864517a-edd5-466d-867d-c819f1c052bb", "DeckLinkAPI._BMDDeckLinkConfigurationID")]
	public enum _BMDDeckLinkConfigurationID
	{
		/// <summary>
		/// The same four-character packing applies here. Six codes ('byps', 'ctad', 'vocn', 'vicn',
		/// 'aocn', 'aicn') carry the same numbers as attribute IDs. Casting a value between the two
		/// enums lands on a matching key only for those six.
		/// </summary>
		bmdDeckLinkConfigSwapSerialRxTx                       = 0x73737274, /* 'ssrt' -- flag */
		/// <summary>
		/// A leading digit still packs as its ASCII byte: '3' is 0x33, giving 0x33647066.
		/// </summary>
		bmdDeckLinkConfigHDMI3DPackingFormat                  = 0x33647066, /* '3dpf' -- int */
		bmdDeckLinkConfigBypass                               = 0x62797073, /* 'byps' -- flag */
		bmdDeckLinkConfigClockTimingAdjustment                = 0x63746164, /* 'ctad' -- int (-50 to 50) */
		bmdDeckLinkConfigAnalogAudioConsumerLevels            = 0x6161636c, /* 'aacl' -- flag */
		bmdDeckLinkConfigSwapHDMICh3AndCh4OnInput             = 0x68693334, /* 'hi34' -- flag */
		bmdDeckLinkConfigSwapHDMICh3AndCh4OnOutput            = 0x686f3334, /* 'ho34' -- flag */
		bmdDeckLinkConfigFieldFlickerRemoval                  = 0x66646672, /* 'fdfr' -- flag */
		bmdDeckLinkConfigHD1080p24ToHD1080i5994Conversion     = 0x746f3539, /* 'to59' -- flag */
		bmdDeckLinkConfig444SDIVideoOutput                    = 0x3434346f, /* '444o' -- flag */
		bmdDeckLinkConfigBlackVideoOutputDuringCapture        = 0x62766f63, /* 'bvoc' -- flag */
		bmdDeckLinkConfigLowLatencyVideoOutput                = 0x6c6c766f, /* 'llvo' -- flag */
		bmdDeckLinkConfigDownConversionOnAllAnalogOutput      = 0x6361616f, /* 'caao' -- flag */
		bmdDeckLinkConfigSMPTELevelAOutput                    = 0x736d7461, /* 'smta' -- flag */
		bmdDeckLinkConfigVideoOutputUsesInternalClock         = 0x766f6963, /* 'voic' -- flag */
		bmdDeckLinkConfigForceFullRange                       = 0x6f666672, /* 'offr' -- flag */
		bmdDeckLinkConfigRec2020Output                        = 0x72656332, /* 'rec2' -- flag */
		/// <summary>
		/// Uppercase code: 'S' is 0x53 and 'D' is 0x44, so the value starts 0x5344.
		/// </summary>
		bmdDeckLinkConfigQuadLinkSDIVideoOutputSquareDivisionSplit = 0x53445153, /* 'SDQS' -- flag */
		bmdDeckLinkConfigOutput1080pAsPsF                     = 0x70667072, /* 'pfpr' -- flag */
		bmdDeckLinkConfigVideoOutputConnection                = 0x766f636e, /* 'vocn' -- int (see _BMDVideoConnection for values) */
		bmdDeckLinkConfigVideoOutputConversionMode            = 0x766f636d, /* 'vocm' -- int (see _BMDVideoOutputConversionMode for values) */
		bmdDeckLinkConfigAnalogVideoOutputFlags               = 0x61766f66, /* 'avof' -- int (see _BMDAnalogVideoFlags for values) */
		bmdDeckLinkConfigReferenceInputTimingOffset           = 0x676c6f74, /* 'glot' -- int */
		bmdDeckLinkConfigVideoOutputIdleOperation             = 0x766f696f, /* 'voio' -- int (see _BMDIdleVideoOutputOperation for values) */
		bmdDeckLinkConfigDefaultVideoOutputMode               = 0x64766f6d, /* 'dvom' -- int (see _BMDDisplayMode for values) */
		bmdDeckLinkConfigDefaultVideoOutputModeFlags          = 0x64766f66, /* 'dvof' -- int (see _BMDVideoOutputFlags for values) */
		bmdDeckLinkConfigSDIOutputLinkConfiguration           = 0x736f6c63, /* 'solc' -- int (see _BMDLinkConfiguration for values) */
		bmdDeckLinkConfigHDMITimecodePacking                  = 0x6874706b, /* 'htpk' -- int */
		bmdDeckLinkConfigAdvancedVideoOutputConversionMode    = 0x616f636d, /* 'aocm' -- int (see _BMDAdvancedVideoOutputConversionMode for values) */
		bmdDeckLinkConfigAdvancedVideoOutputConversionAspect  = 0x616f6361, /* 'aoca' -- int (see _BMDAspectRatio for values) */
		/// <summary>
		/// Only the stored setting is 64-bit; this ID is an int like the rest.
		/// </summary>
		bmdDeckLinkConfigPlaybackGroup                        = 0x706c6772, /* 'plgr' -- int64 */
		bmdDeckLinkConfigVideoOutputComponentLumaGain         = 0x6f636c67, /* 'oclg' -- float */
		bmdDeckLinkConfigVideoOutputComponentChromaBlueGain   = 0x6f636362, /* 'occb' -- float */
		bmdDeckLinkConfigVideoOutputComponentChromaRedGain    = 0x6f636372, /* 'occr' -- float */
		bmdDeckLinkConfigVideoOutputCompositeLumaGain         = 0x6f696c67, /* 'oilg' -- float */
		bmdDeckLinkConfigVideoOutputCompositeChromaGain       = 0x6f696367, /* 'oicg' -- float */
		bmdDeckLinkConfigVideoOutputSVideoLumaGain            = 0x6f736c67, /* 'oslg' -- float */
		bmdDeckLinkConfigVideoOutputSVideoChromaGain          = 0x6f736367, /* 'oscg' -- float */
		bmdDeckLinkConfigVideoInputScanning                   = 0x76697363, /* 'visc' -- int (see _BMDVideoInputScanning for values) */
		bmdDeckLinkConfigUseDedicatedLTCInput                 = 0x646c7463, /* 'dltc' -- flag */
		/// <summary>
		/// The stated default names a member of another enum, not of this one.
		/// </summary>
		bmdDeckLinkConfigSDIInput3DPayloadOverride            = 0x33646473, /* '3dds' -- int (defaults to bmdVideoOutputFlagDefault) */
		bmdDeckLinkConfigCapture1080pAsPsF                    = 0x63667072, /* 'cfpr' -- flag */
		bmdDeckLinkConfigVideoInputConnection                 = 0x7669636e, /* 'vicn' -- int (see _BMDVideoConnection for values) */
		bmdDeckLinkConfigAnalogVideoInputFlags                = 0x61766966, /* 'avif' -- int (see _BMDAnalogVideoFlags for values) */
		bmdDeckLinkConfigVideoInputConversionMode             = 0x7669636d, /* 'vicm' -- int (see _BMDVideoInputConversionMode for values) */
		bmdDeckLinkConfig32PulldownSequenceInitialTimecodeFrame = 0x70646966, /* 'pdif' -- int */
		/// <summary>
		/// The three VANC mapping IDs differ only in the last byte, 0x31 to 0x33 ('1' to '3').
		/// </summary>
		bmdDeckLinkConfigVANCSourceLine1Mapping               = 0x76736c31, /* 'vsl1' -- int */
		bmdDeckLinkConfigVANCSourceLine2Mapping               = 0x76736c32, /* 'vsl2' -- int */
		bmdDeckLinkConfigVANCSourceLine3Mapping               = 0x76736c33, /* 'vsl3' -- int */
		bmdDeckLinkConfigCapturePassThroughMode               = 0x6370746d, /* 'cptm' -- int (see _BMDPassThroughMode for values) */
		bmdDeckLinkConfigCaptureGroup                         = 0x63706772, /* 'cpgr' -- int64 */
		bmdDeckLinkConfigVideoInputComponentLumaGain          = 0x69636c67, /* 'iclg' -- float */
		bmdDeckLinkConfigVideoInputComponentChromaBlueGain    = 0x69636362, /* 'iccb' -- float */
		bmdDeckLinkConfigVideoInputComponentChromaRedGain     = 0x69636372, /* 'iccr' -- float */
		bmdDeckLinkConfigVideoInputCompositeLumaGain          = 0x69696c67, /* 'iilg' -- float */
		bmdDeckLinkConfigVideoInputCompositeChromaGain        = 0x69696367, /* 'iicg' -- float */
		bmdDeckLinkConfigVideoInputSVideoLumaGain             = 0x69736c67, /* 'islg' -- float */
		bmdDeckLinkConfigVideoInputSVideoChromaGain           = 0x69736367, /* 'iscg' -- float */
		bmdDeckLinkConfigInternalKeyingAncillaryDataSource    = 0x696b6173, /* 'ikas' -- int */
		bmdDeckLinkConfigMicrophonePhantomPower               = 0x6d706870, /* 'mphp' -- flag - implies that some form of bias is applied to AES-EBU input but does NOT imply that 48V phantom power is being provided */
		bmdDeckLinkConfigAudioInputConnection                 = 0x6169636e, /* 'aicn' -- int (see _BMDAudioConnection for values) */
		/// <summary>
		/// The four input scale IDs differ only in the last byte, '1' to '4' (0x31 to 0x34). The
		/// output scales further down follow the same rule.
		/// </summary>
		bmdDeckLinkConfigAnalogAudioInputScaleChannel1        = 0x61697331, /* 'ais1' -- float (defaults to +18dB) */
		bmdDeckLinkConfigAnalogAudioInputScaleChannel2        = 0x61697332, /* 'ais2' -- float (defaults to +18dB) */
		bmdDeckLinkConfigAnalogAudioInputScaleChannel3        = 0x61697333, /* 'ais3' -- float (defaults to +18dB) */
		bmdDeckLinkConfigAnalogAudioInputScaleChannel4        = 0x61697334, /* 'ais4' -- float (defaults to +18dB) */
		bmdDeckLinkConfigDigitalAudioInputScale               = 0x64616973, /* 'dais' -- float (defaults to 0dB) */
		bmdDeckLinkConfigMicrophoneInputGain                  = 0x6d696367, /* 'micg' -- float (defaults to +22dB) */
		bmdDeckLinkConfigAudioOutputAESAnalogSwitch           = 0x616f6161, /* 'aoaa' -- flag */
		bmdDeckLinkConfigAnalogAudioOutputScaleChannel1       = 0x616f7331, /* 'aos1' -- float (defaults to -12dBFS) */
		bmdDeckLinkConfigAnalogAudioOutputScaleChannel2       = 0x616f7332, /* 'aos2' -- float (defaults to -12dBFS) */
		bmdDeckLinkConfigAnalogAudioOutputScaleChannel3       = 0x616f7333, /* 'aos3' -- float (defaults to -12dBFS) */
		bmdDeckLinkConfigAnalogAudioOutputScaleChannel4       = 0x616f7334, /* 'aos4' -- float (defaults to -12dBFS) */
		bmdDeckLinkConfigDigitalAudioOutputScale              = 0x64616f73, /* 'daos' -- float (defaults to 0dB) */
		bmdDeckLinkConfigHeadphoneVolume                      = 0x68766f6c, /* 'hvol' -- float (defaults to 0dB) */
		bmdDeckLinkConfigDeviceInformationLabel               = 0x64696c61, /* 'dila' -- string */
		bmdDeckLinkConfigDeviceInformationSerialNumber        = 0x6469736e, /* 'disn' -- string */
		bmdDeckLinkConfigDeviceInformationCompany             = 0x6469636f, /* 'dico' -- string */
		bmdDeckLinkConfigDeviceInformationPhone               = 0x64697068, /* 'diph' -- string */
		bmdDeckLinkConfigDeviceInformationEmail               = 0x6469656d, /* 'diem' -- string */
		bmdDeckLinkConfigDeviceInformationDate                = 0x64696461, /* 'dida' -- string */
		bmdDeckLinkConfigDeckControlConnection                = 0x6463636f, /* 'dcco' -- int (see _BMDDeckControlConnection for values) */
		bmdDeckLinkConfigDeviceActiveProfileID                = 0x64617069, /* 'dapi' -- int (see _BMDProfileID for values) */
	}

	/* enum _BMDDetectedVideoInputFormatFlags */

	[TypeIdentifierAttribute("d864517a-edd5-466d-867d-c819f1c052bb", "DeckLinkAPI._BMDDetectedVideoInputFormatFlags")]
	public enum _BMDDetectedVideoInputFormatFlags
	{
		/// <summary>
		/// Each member is one bit, so a detected format can set several at once, such as a colour
		/// format plus a bit depth. There is no zero member, so test each bit with AND.
		/// </summary>
		bmdDetectedVideoInputYCbCr422                         = 1 << 0,
		bmdDetectedVideoInputRGB444                           = 1 << 1,
		bmdDetectedVideoInputDualStream3D                     = 1 << 2,
		bmdDetectedVideoInput12BitDepth                       = 1 << 3,
		bmdDetectedVideoInput10BitDepth                       = 1 << 4,
		bmdDetectedVideoInput8BitDepth                        = 1 << 5,
	}

	/* enum _BMDFrameFlags */

	[TypeIdentifierAttribute("d864517a-edd5-466d-867d-c819f1c052bb", "DeckLinkAPI._BMDFrameFlags")]
	public enum _BMDFrameFlags
	{
		/// <summary>
		/// Default is 0, and ANDing any value with 0 gives 0. Test for it with == rather than with
		/// a mask.
		/// </summary>
		bmdFrameFlagDefault                                   = 0,
		bmdFrameFlagFlipVertical                              = 1 << 0,
		bmdFrameContainsHDRMetadata                           = 1 << 1,
		bmdFrameContainsCintelMetadata                        = 1 << 2,
		/// <summary>
		/// Bit 21 is 0x200000, or 2097152.
		/// </summary>
		bmdFrameHasNoInputDevice                              = 1 << 21,
		/// <summary>
		/// Bit 30 is 0x40000000, or 1073741824, the highest positive single-bit int.
		/// </summary>
		bmdFrameCapturedAsPsF                                 = 1 << 30,
		/// <summary>
		/// 1 &lt;&lt; 31 in int is 0x80000000, which is -2147483648. Any flags value with this bit
		/// set is negative, so test with (flags &amp; bmdFrameHasNoInputSource) != 0, never with
		/// &gt; 0. As a uint it reads 2147483648.
		/// </summary>
		bmdFrameHasNoInputSource                              = 1 << 31,
	}

	/* enum _BMDSupportedVideoModeFlags */

	[TypeIdentifierAttribute("d864517a-edd5-466d-867d-c819f1c052bb", "DeckLinkAPI._BMDSupportedVideoModeFlags")]
	public enum _BMDSupportedVideoModeFlags
	{
		/// <summary>
		/// Default is 0, so compare it with ==. The SDI link bits are 4 (single), 8 (dual) and 16
		/// (quad), and more than one can be set at once.
		/// </summary>
		bmdSupportedVideoModeDefault                          = 0,
		bmdSupportedVideoModeKeying                           = 1 << 0,
		bmdSupportedVideoModeDualStream3D                     = 1 << 1,
		bmdSupportedVideoModeSDISingleLink                    = 1 << 2,
		bmdSupportedVideoModeSDIDualLink                      = 1 << 3,
		bmdSupportedVideoModeSDIQuadLink                      = 1 << 4,
		bmdSupportedVideoModeInAnyProfile                     = 1 << 5,
	}

	/* enum _BMDVideoConnection */

	[TypeIdentifierAttribute("d864517a-edd5-466d-867d-c819f1c052bb", "DeckLinkAPI._BMDVideoConnection")]
	public enum _BMDVideoConnection
	{
		/// <summary>
		/// Unspecified is 0 and matches no bit under AND. The others are single bits from 1 to 32,
		/// so a mask of every connection is 63.
		/// </summary>
		bmdVideoConnectionUnspecified                         = 0,
		bmdVideoConnectionSDI                                 = (1 << 0),
		bmdVideoConnectionHDMI                                = (1 << 1),
		bmdVideoConnectionOpticalSDI                          = (1 << 2),
		bmdVideoConnectionComponent                           = (1 << 3),
		bmdVideoConnectionComposite                           = (1 << 4),
		bmdVideoConnectionSVideo                              = (1 << 5),
	}

	/* enum _BMDVideoIOSupport */

	[TypeIdentifierAttribute("d864517a-edd5-466d-867d-c819f1c052bb", "DeckLinkAPI._BMDVideoIOSupport")]
	public enum _BMDVideoIOSupport
	{
		/// <summary>
		/// There is no zero member. A device that supports both directions reads 3, so test each
		/// bit separately.
		/// </summary>
		bmdDeviceSupportsCapture                              = (1 << 0),
		bmdDeviceSupportsPlayback                             = (1 << 1),
	}

	/* enum _BMDVideoInputConversionMode */

	[TypeIdentifierAttribute("d864517a-edd5-466d-867d-c819f1c052bb", "DeckLinkAPI._BMDVideoInputConversionMode")]
	public enum _BMDVideoInputConversionMode
	{
		/// <summary>
		/// These are four-character codes, not bits, so compare with == and never combine them with
		/// OR. 'none' packs to 0x6e6f6e65, not 0, so an unset default(enum) of 0 is not
		/// bmdNoVideoInputConversion.
		/// </summary>
		bmdNoVideoInputConversion                             = 0x6e6f6e65, /* 'none' */
		/// <summary>
		/// Leading digits pack as ASCII: '1' is 0x31 and '0' is 0x30, giving 0x31306c62.
		/// </summary>
		bmdVideoInputLetterboxDownconversionFromHD1080        = 0x31306c62, /* '10lb' */
		bmdVideoInputAnamorphicDownconversionFromHD1080       = 0x3130616d, /* '10am' */
		bmdVideoInputLetterboxDownconversionFromHD720         = 0x37326c62, /* '72lb' */
		bmdVideoInputAnamorphicDownconversionFromHD720        = 0x3732616d, /* '72am' */
		bmdVideoInputLetterboxUpconversion                    = 0x6c627570, /* 'lbup' */
		bmdVideoInputAnamorphicUpconversion                   = 0x616d7570, /* 'amup' */
	}

	/* enum _BMDVideoInputFlags */

	[TypeIdentifierAttribute("d864517a-edd5-466d-867d-c819f1c052bb", "DeckLinkAPI._BMDVideoInputFlags")]
	public enum _BMDVideoInputFlags
	{
		/// <summary>
		/// Default 0 means no options. Options combine by OR, so format detection plus
		/// capture-group sync is 1 | 4 = 5.
		/// </summary>
		bmdVideoInputFlagDefault                              = 0,
		bmdVideoInputEnableFormatDetection                    = 1 << 0,
		bmdVideoInputDualStream3D                             = 1 << 1,
		bmdVideoInputSynchronizeToCaptureGroup                = 1 << 2,
	}

	/* enum _BMDVideoInputFormatChangedEvents */

	[TypeIdentifierAttribute("d864517a-edd5-466d-867d-c819f1c052bb", "DeckLinkAPI._BMDVideoInputFormatChangedEvents")]
	public enum _BMDVideoInputFormatChangedEvents
	{
		/// <summary>
		/// A single event can report several changes at once. For example, 3 means both display
		/// mode and field dominance changed. There is no zero member, so check each bit with AND.
		/// </summary>
		bmdVideoInputDisplayModeChanged                       = 1 << 0,
		bmdVideoInputFieldDominanceChanged                    = 1 << 1,
		bmdVideoInputColorspaceChanged                        = 1 << 2,
	}

}
