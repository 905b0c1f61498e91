Option Strict Off
Option Explicit On

Partial Public Module ModuleFiles
	'----------------
	' TheskemAvoda
	'----------------
	<CLSCompliant(False)> Public Structure THeskem_avoda
		''' <summary>
		''' Heskem_name holds the name as raw bytes, and this Byte holds its length separately. The
		''' buffer that Initialize creates has 21 bytes, and a Byte count can never exceed 255, so
		''' code that fills the name should keep the two in agreement.
		''' </summary>
		Dim Heskem_nameLen As Byte
        Dim Heskem_name() As Byte
		Dim Worker_pay_type As Byte
		''' <summary>
		''' UShort holds 0 to 65535 and is not a CLS-compliant type, which is why the structure
		''' carries CLSCompliant(False).
		''' </summary>
		Dim Worker_full_hours As UShort
		Dim Worker_full_time_in_day_hol As TTimeOnly
    ''' <summary>
    ''' Stays Nothing until Initialize runs, and then holds four rate entries at indexes 0 to 3. The
    ''' erev_hag, hag, yom_vav and shabat tables below follow the same shape.
    ''' </summary>
    Dim Tarifim_of_shaot_nosafot_day_hol() As TTarif_of_shaot_nosafot
		''' <summary>
		''' Only the first of three numbered break pairs is stored here. The _2 and _3 pairs are in
		''' THeskem_Avoda_2, so any code that handles all three must read both structures together.
		''' </summary>
		Dim Hafsaka_lo_mefutsal_yom_hol_1 As Single
		Dim Hafsaka_meal_lo_mefutsal_yom_hol_1 As Single
    '******************************************************
    'New Tiksham
		Dim hariga_entry_mukdam_from As TTimeOnly
		''' <summary>
		''' This field and hariga_entry_mukdam_from form one from/to window, and the ihur pair below
		''' forms a second. days_for_harigim near the end of the structure goes with these four
		''' fields by name.
		''' </summary>
		Dim hariga_entry_mukdam_to As TTimeOnly
		Dim hariga_entry_ihur_from As TTimeOnly
		Dim hariga_entry_ihur_to As TTimeOnly
    '******************************************************
    'Tikun Shaot
		Dim hafsaka_enabled_lo_mefutsal_yom_hol As Byte

		''' <summary>
		''' This Byte switch goes with the tikun_entry and tikun_exit triples that follow. Each
		''' triple has a mi_shaa bound, an ad_shaa bound and a result time.
		''' </summary>
		Dim tikun_shaot_knisa_yetsia_enabled As Byte

		''' <summary>
		''' Entries 1 to 3 and exits 1 and 2 sit together here. Entry 4 and exits 3 and 4 come after
		''' b_tikun_mishmarot, so the numbering is not contiguous in field order.
		''' </summary>
		Dim tikun_entry_1_mi_shaa As TTimeOnly
		Dim tikun_entry_1_ad_shaa As TTimeOnly
		Dim tikun_entry_1_result As TTimeOnly

		Dim tikun_entry_2_mi_shaa As TTimeOnly
		Dim tikun_entry_2_ad_shaa As TTimeOnly
		Dim tikun_entry_2_result As TTimeOnly


		Dim tikun_entry_3_mi_shaa As TTimeOnly
		Dim tikun_entry_3_ad_shaa As TTimeOnly
		Dim tikun_entry_3_result As TTimeOnly


		Dim tikun_exit_1_mi_shaa As TTimeOnly
		Dim tikun_exit_1_ad_shaa As TTimeOnly
		Dim tikun_exit_1_result As TTimeOnly

		Dim tikun_exit_2_mi_shaa As TTimeOnly
		Dim tikun_exit_2_ad_shaa As TTimeOnly
		Dim tikun_exit_2_result As TTimeOnly

		''' <summary>
		''' Flags throughout this structure are stored as Byte rather than Boolean.
		''' </summary>
		Dim b_tikun_mishmarot As Byte
		''' <summary>
		''' Each triple here keeps the same three-part shape as the ones above, and each has a
		''' matching days_for_ Byte near the end of the structure.
		''' </summary>
		Dim tikun_entry_4_mi_shaa As TTimeOnly
		Dim tikun_entry_4_ad_shaa As TTimeOnly
		Dim tikun_entry_4_result As TTimeOnly

		Dim tikun_exit_3_mi_shaa As TTimeOnly
		Dim tikun_exit_3_ad_shaa As TTimeOnly
		Dim tikun_exit_3_result As TTimeOnly

		Dim tikun_exit_4_mi_shaa As TTimeOnly
		Dim tikun_exit_4_ad_shaa As TTimeOnly
		Dim tikun_exit_4_result As TTimeOnly

		Dim not_used_tikun_mishmarot_exit_2_ad_shaa As TTimeOnly
		Dim not_used_tikun_mishmarot_exit_3_mi_shaa As TTimeOnly
		Dim not_used_tikun_mishmarot_exit_3_ad_shaa As TTimeOnly
		'******************************************************
		Dim b_hadpasa_hodshi_shaot_be_hoser As Byte
		Dim b_hishuv_kamut_shaot_hodshiot_dinami As Byte
		Dim not_used_shaot_be_shishi As TTimeOnly
		Dim not_used_shaot_be_shabat As TTimeOnly


		Dim Worker_full_time_in_day_erev_hag As TTimeOnly

    Dim Tarifim_of_shaot_nosafot_erev_hag() As TTarif_of_shaot_nosafot

		Dim Worker_full_time_in_day_hag As TTimeOnly

    Dim Tarifim_of_shaot_nosafot_hag() As TTarif_of_shaot_nosafot

		Dim Worker_full_time_in_day_yom_vav As TTimeOnly

    Dim Tarifim_of_shaot_nosafot_yom_vav() As TTarif_of_shaot_nosafot

		Dim Worker_full_time_in_day_shabat As TTimeOnly

    Dim Tarifim_of_shaot_nosafot_shabat() As TTarif_of_shaot_nosafot

		Dim max_yomei_shishi As Byte
		Dim max_shabatot As Byte
		Dim b_hadpasa_shaot_be_hoser_yomi As Byte
		''' <summary>
		''' The five TTikunShaot2 fields give three for Knisa and two for Yetsia, which is the same
		''' three-and-two split as the original entry and exit triples above.
		''' </summary>
		Dim TikunShaot2Knisa1 As TTikunShaot2
		Dim TikunShaot2Knisa2 As TTikunShaot2
		Dim TikunShaot2Knisa3 As TTikunShaot2
		Dim TikunShaot2Yetsia1 As TTikunShaot2
		Dim TikunShaot2Yetsia2 As TTikunShaot2
		''' <summary>
		''' This Byte switch is stored next to the four TIgulShaotAvoda fields that follow it.
		''' </summary>
		Dim b_igul_shaot_avoda As Byte

		Dim IgulShaotAvoda1 As TIgulShaotAvoda
		Dim IgulShaotAvoda2 As TIgulShaotAvoda
		Dim IgulShaotAvoda3 As TIgulShaotAvoda
		Dim IgulShaotAvoda4 As TIgulShaotAvoda


		Dim b_get_hag_hours_from_heskem_avoda As Byte
		Dim not_used_b_tikun_mishmarot_automatic As Byte
		Dim max_shaa_yetsiat_laila As TTimeOnly
		Dim max_shaot_be_mishmeret As TTimeOnly
		Dim b_hadpasat_nosafot_yomi As Byte
		Dim b_kizuz_shaot As Byte
		Dim b_shaot_kvuot As Byte

		Dim heskem_shayah_le_hevra As Byte

		Dim b_EnableKamutYomejShishiBeHodesh As Byte
		Dim b_EnableKamutShabatotBeHodesh As Byte

		Dim b_globally As Byte

		Dim b_lehitalem_mi_shgiot_knisa_yetsia As Byte

		Dim kol_yom_avoda_she_higiu As TTimeOnly

		Dim b_ShimushBeTablaDivuahMeuhedet As Byte

		''' <summary>
		''' This is stored as a plain Integer, so any conversion to or from a display colour takes
		''' place wherever the field is read or written.
		''' </summary>
		Dim ColorOfHeskem As Integer

        ''' <summary>
        ''' There is one Byte for each correction set, named to match it: entries 1 to 4, exits 1 to
        ''' 4, and the hariga windows.
        ''' </summary>
        Dim days_for_tikun_entry1 As Byte
        Dim days_for_tikun_entry2 As Byte
        Dim days_for_tikun_entry3 As Byte
        Dim days_for_tikun_exit1 As Byte
        Dim days_for_tikun_exit2 As Byte
        Dim days_for_harigim As Byte
        Dim days_for_tikun_entry4 As Byte
        Dim days_for_tikun_exit3 As Byte
        Dim days_for_tikun_exit4 As Byte
        ''' <summary>
        ''' After Initialize this holds two bytes at indexes 0 and 1.
        ''' </summary>
        Dim Reserved() As Byte

        ''' <summary>
        ''' Must be called before any array field is used, because a new structure leaves every
        ''' array field as Nothing. ReDim allocates new zero-filled arrays, so calling Initialize
        ''' again discards any name, rates or reserved bytes already held. Arrays are reference
        ''' types, so a copy of this structure taken by assignment shares these arrays until one
        ''' side calls Initialize.
        ''' </summary>
        Public Sub Initialize()
            ' In VB, ReDim Heskem_name(20) gives 21 elements, indexes 0 to 20.
            ReDim Heskem_name(20)
            Heskem_name.Initialize()
            ' ReDim with an upper bound of 3 gives four elements. All five rate tables use this
            ' same size.
            ReDim Tarifim_of_shaot_nosafot_day_hol(3)
            Tarifim_of_shaot_nosafot_day_hol.Initialize()
            ReDim Tarifim_of_shaot_nosafot_erev_hag(3)
            Tarifim_of_shaot_nosafot_erev_hag.Initialize()
            ReDim Tarifim_of_shaot_nosafot_hag(3)
            Tarifim_of_shaot_nosafot_hag.Initialize()
            ReDim Tarifim_of_shaot_nosafot_yom_vav(3)
            Tarifim_of_shaot_nosafot_yom_vav.Initialize()
            ReDim Tarifim_of_shaot_nosafot_shabat(3)
            Tarifim_of_shaot_nosafot_shabat.Initialize()
            ReDim Reserved(HESKEM_AVODA_RESERVED)
            Reserved.Initialize()
        End Sub
	End Structure

	'----------------
	'13-12-05
	'THeskem_Avoda_2
	'----------------
	<CLSCompliant(False)> Public Structure THeskem_Avoda_2
		''' <summary>
		''' THeskem_Avoda_2 holds further settings that sit alongside THeskem_avoda, such as the _2
		''' and _3 break pairs and the evening hour tables. It is always handled through its own
		''' Initialize.
		''' </summary>
		Dim days_yom_hol As Byte

		Dim Worker_full_time_boker_in_day_hol As TTimeOnly

    ''' <summary>
    ''' Like the rate tables in THeskem_avoda, this is Nothing until Initialize, which sizes it to
    ''' four entries.
    ''' </summary>
    Dim Tarifim_of_shaot_nosafot_mefutsal_alef_ad_hei() As TTarif_of_shaot_nosafot


		Dim time_from_boker_yom_hol As TTimeOnly
		Dim time_to_boker_yom_hol As TTimeOnly
		Dim old_time_from_2_yom_hol As TTimeOnly
		Dim old_time_to_2_yom_hol As TTimeOnly
		Dim index_kol_shaa_yom_hol As Byte
		Dim time_from_1_yom_vav As TTimeOnly
		Dim time_to_1_yom_vav As TTimeOnly
		Dim time_from_2_yom_vav As TTimeOnly
		Dim time_to_2_yom_vav As TTimeOnly
		Dim index_kol_shaa_yom_vav As Byte
		Dim time_from_1_yom_shabat As TTimeOnly
		Dim time_to_1_yom_shabat As TTimeOnly
		Dim time_from_2_yom_shabat As TTimeOnly
		Dim time_to_2_yom_shabat As TTimeOnly
		Dim index_kol_shaa_yom_shabat As Byte
		''' <summary>
		''' Each b_hag_be_tashlum Byte is paired with the not_used field that directly follows it,
		''' for erev_hag, hag and hol_ha_moed in turn.
		''' </summary>
		Dim b_hag_be_tashlum_erev_hag As Byte
		Dim not_used_b_lehitalem_be_hishuv_dinami_erev_hag As Byte
		Dim b_hag_be_tashlum_hag As Byte
		Dim not_used_b_lehitalem_be_hishuv_dinami_hag As Byte
		Dim b_hag_be_tashlum_hol_ha_moed As Byte
		Dim not_used_b_lehitalem_be_hishuv_dinami_hol_ha_moed As Byte


		''' <summary>
		''' Together with the _3 pair below, this continues the numbered break pairs whose _1 pair
		''' is stored in THeskem_avoda.
		''' </summary>
		Dim Hafsaka_lo_mefutsal_yom_hol_2 As Single
		Dim Hafsaka_meal_lo_mefutsal_yom_hol_2 As Single
		Dim Hafsaka_lo_mefutsal_yom_hol_3 As Single
		Dim Hafsaka_meal_lo_mefutsal_yom_hol_3 As Single


		'*****************SHAAOT_LILEY_SHABAT
		'*****CHANGE
		Dim b_enable_hafsaka_boker_yom_vav As Byte


		''' <summary>
		''' Each day type has one enable Byte followed by three numbered pairs of Single values. The
		''' same block repeats for yom_vav, shabat, erev_hag, hag and hol_ha_moed.
		''' </summary>
		Dim hafsaka_boker_yom_vav_1 As Single
		Dim hafsaka_meal_boker_yom_vav_1 As Single
		Dim hafsaka_boker_yom_vav_2 As Single
		Dim hafsaka_meal_boker_yom_vav_2 As Single
		Dim hafsaka_boker_yom_vav_3 As Single
		Dim hafsaka_meal_boker_yom_vav_3 As Single
		Dim b_enable_hafsaka_boker_yom_shabat As Byte
		Dim hafsaka_boker_yom_shabat_1 As Single
		Dim hafsaka_meal_boker_yom_shabat_1 As Single
		Dim hafsaka_boker_yom_shabat_2 As Single
		Dim hafsaka_meal_boker_yom_shabat_2 As Single
		Dim hafsaka_boker_yom_shabat_3 As Single
		Dim hafsaka_meal_boker_yom_shabat_3 As Single
		Dim b_enable_hafsaka_boker_erev_hag As Byte
		Dim hafsaka_boker_erev_hag_1 As Single
		Dim hafsaka_meal_boker_erev_hag_1 As Single
		Dim hafsaka_boker_erev_hag_2 As Single
		Dim hafsaka_meal_boker_erev_hag_2 As Single
		Dim hafsaka_boker_erev_hag_3 As Single
		Dim hafsaka_meal_boker_erev_hag_3 As Single
		Dim b_enable_hafsaka_boker_hag As Byte
		Dim hafsaka_boker_hag_1 As Single
		Dim hafsaka_meal_boker_hag_1 As Single
		Dim hafsaka_boker_hag_2 As Single
		Dim hafsaka_meal_boker_hag_2 As Single
		Dim hafsaka_boker_hag_3 As Single
		Dim hafsaka_meal_boker_hag_3 As Single
		Dim b_enable_hafsaka_boker_hol_ha_moed As Byte
		Dim hafsaka_boker_hol_ha_moed_1 As Single
		Dim hafsaka_meal_boker_hol_ha_moed_1 As Single
		Dim hafsaka_boker_hol_ha_moed_2 As Single
		Dim hafsaka_meal_boker_hol_ha_moed_2 As Single
		Dim hafsaka_boker_hol_ha_moed_3 As Single
		Dim hafsaka_meal_boker_hol_ha_moed_3 As Single

		'*****CHANGE
		'*****SHAAOT_LILEY_EREV_SHABBAT
		Dim Worker_full_time_erev_in_day_hol As TTimeOnly


    ''' <summary>
    ''' This array and the ad_shaot_erev arrays for yom_vav and shabat, plus ad_erev_in_erev_hag,
    ''' are each Nothing until Initialize sizes them to four entries.
    ''' </summary>
    Dim ad_shaot_erev_yom_hol() As TTimeOnlyLong


    Dim ad_shaot_erev_yom_vav() As TTimeOnlyLong


		Dim Worker_full_time_erev_in_yom_vav As TTimeOnly

		Dim not_used_lehashev_shaot_dinamiot_lefi_mishmeret_hol As Byte
		Dim not_used_lehashev_shaot_dinamiot_lefi_mishmeret_yom_vav As Byte

		Dim b_hishuv_shaot_benifrad_beheskem_hodshi_yom_vav As Byte
		Dim b_hishuv_shaot_benifrad_beheskem_hodshi_shabat As Byte
		Dim b_hishuv_shaot_benifrad_beheskem_hodshi_erev_hag As Byte
		Dim b_hishuv_shaot_benifrad_beheskem_hodshi_hag As Byte
		Dim b_hishuv_shaot_benifrad_beheskem_hodshi_hol_ha_moed As Byte

        '*****************
        '*****************SHAAOT_LILEY_EREV_SHABBAT
        '****************

        <CLSCompliant(False)> Dim ad_shaot_erev_shabat() As TTimeOnlyLong

		Dim Worker_full_time_erev_in_shabat As TTimeOnly

		Dim not_used_lehashev_shaot_dinamiot_lefi_mishmeret_shabat As Byte

		'*****************SHAAOT_LILEY_EREV_HAG
		Dim from_time_1_in_erev_hag As TTimeOnly
		Dim to_time_1_in_erev_hag As TTimeOnly
		Dim full_time_erev_in_day_erev_hag As TTimeOnly

    ''' <summary>
    ''' Sized to four entries by Initialize. In contrast, hag and hol_ha_moed store their limits as
    ''' three separate numbered TTimeOnlyLong fields rather than as an array.
    ''' </summary>
    Dim ad_erev_in_erev_hag() As TTimeOnlyLong

		Dim not_used_lehashev_shaot_dinamiot_lefi_mishmeret_erev_hag As Byte

    ''' <summary>
    ''' This array and the _ad and _result arrays below are parallel, each sized to three entries by
    ''' Initialize. The from, ad and result values at the same index belong together, so a change to
    ''' one array's size must be made to all three.
    ''' </summary>
    Dim hashlamat_shaot_erev_hag_from() As TTimeOnly

    Dim hashlamat_shaot_erev_hag_ad() As TTimeOnly

    Dim hashlamat_shaot_erev_hag_result() As TTimeOnly


		'*****************SHAAOT_LILEY_HAG
		Dim from_time_boker_1_in_hag As TTimeOnly
		Dim to_time_boker_1_in_hag As TTimeOnly
		Dim full_time_erev_in_hag As TTimeOnly
		''' <summary>
		''' These are single fields rather than an array, so they need no allocation and are usable
		''' without calling Initialize.
		''' </summary>
		Dim ad_erev_1_hag As TTimeOnlyLong
		Dim ad_erev_2_hag As TTimeOnlyLong
		Dim ad_erev_3_hag As TTimeOnlyLong
		Dim not_used_lehashev_shaot_dinamiot_lefi_mishmeret_hag As Byte

		'******************LISHMGAT_SHAOT_LILEY_BEHOL_HAMOED
		Dim not_used_lehashev_shaot_dinamiot_lefi_mishmeret_hol_ha_moed As Byte
		Dim from_time_boker_1_in_hol_ha_moed As TTimeOnly
		Dim to_time_boker_1_in_hol_ha_moed As TTimeOnly
		Dim full_time_in_day_hol_ha_moed As TTimeOnly
		Dim ad_1_hol_ha_moed As TTimeOnlyLong
		Dim ad_2_hol_ha_moed As TTimeOnlyLong
		Dim ad_3_hol_ha_moed As TTimeOnlyLong
		Dim full_time_erev_in_hol_ha_moed As TTimeOnly
		Dim ad_erev_1_hol_ha_moed As TTimeOnlyLong
		Dim ad_erev_2_hol_ha_moed As TTimeOnlyLong
		Dim ad_erev_3_hol_ha_moed As TTimeOnlyLong

		'******************SHAOT_LECASH_BEHOL_HAMOED
		Dim hashlamat_shaot_hol_hamoed_from_1 As TTimeOnly
		''' <summary>
		''' hol_ha_moed keeps its two from/to/result sets as separately named fields, unlike the
		''' erev_hag sets, which are stored in parallel arrays.
		''' </summary>
		Dim hashlamat_shaot_hol_hamoed_to_1 As TTimeOnly
		Dim hashlamat_shaot_hol_hamoed_result_1 As TTimeOnly

		Dim hashlamat_shaot_hol_hamoed_from_2 As TTimeOnly
		Dim hashlamat_shaot_hol_hamoed_to_2 As TTimeOnly
		Dim hashlamat_shaot_hol_hamoed_result_2 As TTimeOnly

    ''' <summary>
    ''' Initialize gives this 19 bytes, indexes 0 to 18.
    ''' </summary>
    Dim Reserved() As Byte

        ''' <summary>
        ''' As with THeskem_avoda, every array field here is Nothing until this runs, and running it
        ''' again replaces the arrays with new zero-filled ones. The single TTimeOnly and
        ''' TTimeOnlyLong fields are not touched.
        ''' </summary>
        Public Sub Initialize()
            ReDim Tarifim_of_shaot_nosafot_mefutsal_alef_ad_hei(3)
            Tarifim_of_shaot_nosafot_mefutsal_alef_ad_hei.Initialize()
            ReDim ad_shaot_erev_yom_hol(3)
            ad_shaot_erev_yom_hol.Initialize()
            ReDim ad_shaot_erev_yom_vav(3)
            ad_shaot_erev_yom_vav.Initialize()
            ReDim ad_shaot_erev_shabat(3)
            ad_shaot_erev_shabat.Initialize()
            ReDim ad_erev_in_erev_hag(3)
            ad_erev_in_erev_hag.Initialize()
            ' ReDim with an upper bound of 2 gives three elements, and all three parallel
            ' hashlamat arrays use this same size.
            ReDim hashlamat_shaot_erev_hag_from(2)
            hashlamat_shaot_erev_hag_from.Initialize()
            ReDim hashlamat_shaot_erev_hag_ad(2)
            hashlamat_shaot_erev_hag_ad.Initialize()
            ReDim hashlamat_shaot_erev_hag_result(2)
            hashlamat_shaot_erev_hag_result.Initialize()
            ReDim Reserved(HESKEM_AVODA2_RESERVED)
            Reserved.Initialize()
        End Sub
	End Structure

End Module
