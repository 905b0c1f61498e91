Partial Public Module ModuleFiles

    ''' <summary>
    ''' Per-day-variant shift and break settings for one work agreement. Each variant repeats one
    ''' shape: a from/to pair of TTimeOnly, usually a full_time value, and three TTimeOnlyLong "ad"
    ''' values. An enable Byte then heads three numbered pairs of Single values. In a Structure, Dim
    ''' gives public access, so these Dim fields are as reachable as the Public ones. The array
    ''' fields stay Nothing until Initialize runs.
    ''' </summary>
    <CLSCompliant(False)>
    Public Structure THeskem_Avoda_3
        ''' <summary>
        ''' The shabat and hag variants of the mishm2 group come first. The matching yom_hol,
        ''' yom_vav, erev_hag and hol_ha_moed variants are declared much further down, so related
        ''' values are not next to each other in declaration order.
        ''' </summary>
        Dim from_time_mishm2_1_in_day_shabat As TTimeOnly
        Dim to_time_mishm2_1_in_day_shabat As TTimeOnly
        Dim full_time_mishm2_in_day_shabat As TTimeOnly
        Dim ad_mishm2_1_shabat As TTimeOnlyLong
        Dim ad_mishm2_2_shabat As TTimeOnlyLong
        Dim ad_mishm2_3_shabat As TTimeOnlyLong

        Dim from_time_mishm2_1_in_hag As TTimeOnly
        Dim to_time_mishm2_1_in_hag As TTimeOnly
        Dim full_time_mishm2_in_hag As TTimeOnly
        Dim ad_mishm2_1_hag As TTimeOnlyLong
        Dim ad_mishm2_2_hag As TTimeOnlyLong
        Dim ad_mishm2_3_hag As TTimeOnlyLong

        ''' <summary>
        ''' These four erev windows for shabat and hag sit apart from the other erev windows
        ''' declared further down. Keep both places in mind when changing erev handling.
        ''' </summary>
        Dim from_time_erev_1_in_day_shabat As TTimeOnly
        Dim to_time_erev_1_in_day_shabat As TTimeOnly
        Dim from_time_erev_1_in_hag As TTimeOnly
        Dim to_time_erev_1_in_hag As TTimeOnly
        ''' <summary>
        ''' Each enable Byte heads three numbered pairs of Single values. In these erev sets the
        ''' plain hafsaka value comes before its hafsaka_meal partner. The mishmeret_2 and boker
        ''' sets below put the meal value first, so copy between sets by name, not by position.
        ''' </summary>
        Dim hafsaka_enabled_erev_yom_hol As Byte
        Dim Hafsaka_erev_yom_hol_1 As Single
        Dim Hafsaka_meal_erev_yom_hol_1 As Single
        Dim Hafsaka_erev_yom_hol_2 As Single
        Dim Hafsaka_meal_erev_yom_hol_2 As Single
        Dim Hafsaka_erev_yom_hol_3 As Single
        Dim Hafsaka_meal_erev_yom_hol_3 As Single
        Dim b_enable_hafsaka_erev_yom_vav As Byte
        Dim hafsaka_erev_yom_vav_1 As Single
        Dim hafsaka_meal_erev_yom_vav_1 As Single
        Dim hafsaka_erev_yom_vav_2 As Single
        Dim hafsaka_meal_erev_yom_vav_2 As Single
        Dim hafsaka_erev_yom_vav_3 As Single
        Dim hafsaka_meal_erev_yom_vav_3 As Single
        Dim b_enable_hafsaka_erev_yom_shabat As Byte
        Dim hafsaka_erev_yom_shabat_1 As Single
        Dim hafsaka_meal_erev_yom_shabat_1 As Single
        Dim hafsaka_erev_yom_shabat_2 As Single
        Dim hafsaka_meal_erev_yom_shabat_2 As Single
        Dim hafsaka_erev_yom_shabat_3 As Single
        Dim hafsaka_meal_erev_yom_shabat_3 As Single
        Dim b_enable_hafsaka_erev_erev_hag As Byte
        Dim hafsaka_erev_erev_hag_1 As Single
        Dim hafsaka_meal_erev_erev_hag_1 As Single
        Dim hafsaka_erev_erev_hag_2 As Single
        Dim hafsaka_meal_erev_erev_hag_2 As Single
        Dim hafsaka_erev_erev_hag_3 As Single
        Dim hafsaka_meal_erev_erev_hag_3 As Single
        Dim b_enable_hafsaka_erev_in_hag As Byte
        Dim hafsaka_erev_in_hag_1 As Single
        Dim hafsaka_meal_erev_in_hag_1 As Single
        Dim hafsaka_erev_in_hag_2 As Single
        Dim hafsaka_meal_erev_in_hag_2 As Single
        Dim hafsaka_erev_in_hag_3 As Single
        Dim hafsaka_meal_erev_in_hag_3 As Single
        Dim b_enable_hafsaka_erev_hol_ha_moed As Byte
        Dim hafsaka_erev_hol_ha_moed_1 As Single
        Dim hafsaka_meal_erev_hol_ha_moed_1 As Single
        Dim hafsaka_erev_hol_ha_moed_2 As Single
        Dim hafsaka_meal_erev_hol_ha_moed_2 As Single
        Dim hafsaka_erev_hol_ha_moed_3 As Single
        Dim hafsaka_meal_erev_hol_ha_moed_3 As Single

        ''' <summary>
        ''' Initialize sizes this to four entries, because ReDim with upper bound 3 gives indices 0
        ''' to 3. Before Initialize the field is Nothing, and indexing it throws.
        ''' </summary>
        Dim shaot_nosafot_hodshi() As TTimeOnlyLong

        ''' <summary>
        ''' Grouped by day variant, with boker, 2 and erev shifts in that order. Yom_hol also has
        ''' one value with no shift in its name.
        ''' </summary>
        Dim shaot_le_hishuv_hoser_dinami_yom_hol As TTimeOnly
        Dim shaot_le_hishuv_hoser_dinami_mishmeret_boker_yom_hol As TTimeOnly
        Dim shaot_le_hishuv_hoser_dinami_mishmeret_2_yom_hol As TTimeOnly
        Dim shaot_le_hishuv_hoser_dinami_mishmeret_erev_yom_hol As TTimeOnly

        Dim shaot_le_hishuv_hoser_dinami_mishmeret_boker_yom_vav As TTimeOnly
        Dim shaot_le_hishuv_hoser_dinami_mishmeret_2_yom_vav As TTimeOnly
        Dim shaot_le_hishuv_hoser_dinami_mishmeret_erev_yom_vav As TTimeOnly
        Dim shaot_le_hishuv_hoser_dinami_mishmeret_boker_yom_shabat As TTimeOnly
        Dim shaot_le_hishuv_hoser_dinami_mishmeret_2_yom_shabat As TTimeOnly
        Dim shaot_le_hishuv_hoser_dinami_mishmeret_erev_yom_shabat As TTimeOnly

        Dim shaot_le_hishuv_hoser_dinami_mishmeret_boker_erev_hag As TTimeOnly
        Dim shaot_le_hishuv_hoser_dinami_mishmeret_2_erev_hag As TTimeOnly
        Dim shaot_le_hishuv_hoser_dinami_mishmeret_erev_erev_hag As TTimeOnly

        Dim shaot_le_hishuv_hoser_dinami_mishmeret_boker_hag As TTimeOnly
        Dim shaot_le_hishuv_hoser_dinami_mishmeret_2_hag As TTimeOnly
        Dim shaot_le_hishuv_hoser_dinami_mishmeret_erev_in_hag As TTimeOnly
        Dim shaot_le_hishuv_hoser_dinami_mishmeret_boker_hol_ha_moed As TTimeOnly
        Dim shaot_le_hishuv_hoser_dinami_mishmeret_2_hol_ha_moed As TTimeOnly
        Dim shaot_le_hishuv_hoser_dinami_mishmeret_erev_hol_ha_moed As TTimeOnly


        ''' <summary>
        ''' The yom_hol group has no erev_in_day_hol window here; that window is declared with the
        ''' other erev windows below.
        ''' </summary>
        Dim from_time_mishmeret_2_in_day_hol As TTimeOnly
        Dim to_time_mishmeret_2_in_day_hol As TTimeOnly
        Dim full_time_mishmeret_2_in_day_hol As TTimeOnly
        Dim ad_mishmeret_2_1_yom_hol As TTimeOnlyLong
        Dim ad_mishmeret_2_2_yom_hol As TTimeOnlyLong
        Dim ad_mishmeret_2_3_yom_hol As TTimeOnlyLong
        ''' <summary>
        ''' Here hafsaka_meal precedes hafsaka in each numbered pair, the opposite of the erev sets
        ''' above.
        ''' </summary>
        Dim enable_hafsaka_mishmeret_2_yom_hol As Byte
        Dim hafsaka_meal_mishmeret_2_yom_hol_1 As Single
        Dim hafsaka_mishmeret_2_yom_hol_1 As Single
        Dim hafsaka_meal_mishmeret_2_yom_hol_2 As Single
        Dim hafsaka_mishmeret_2_yom_hol_2 As Single
        Dim hafsaka_meal_mishmeret_2_yom_hol_3 As Single
        Dim hafsaka_mishmeret_2_yom_hol_3 As Single

        Dim enable_hafsaka_boker_yom_hol As Byte
        Dim hafsaka_meal_boker_yom_hol_1 As Single
        Dim hafsaka_boker_yom_hol_1 As Single
        Dim hafsaka_meal_boker_yom_hol_2 As Single
        Dim hafsaka_boker_yom_hol_2 As Single
        Dim hafsaka_meal_boker_yom_hol_3 As Single
        Dim hafsaka_boker_yom_hol_3 As Single

        ''' <summary>
        ''' Yom_vav has a full group. The shabat variant just below has only break values, because
        ''' its mishm2 times are declared at the top.
        ''' </summary>
        Dim from_time_mishmeret_2_1_in_day_yom_vav As TTimeOnly
        Dim to_time_mishmeret_2_1_in_day_yom_vav As TTimeOnly
        Dim full_time_mishmeret_2_in_day_yom_vav As TTimeOnly
        Dim ad_mishmeret_2_1_yom_vav As TTimeOnlyLong
        Dim ad_mishmeret_2_2_yom_vav As TTimeOnlyLong
        Dim ad_mishmeret_2_3_yom_vav As TTimeOnlyLong
        Dim enable_hafsaka_mishmeret_2_yom_vav As Byte
        Dim hafsaka_meal_mishmeret_2_yom_vav_1 As Single
        Dim hafsaka_mishmeret_2_yom_vav_1 As Single
        Dim hafsaka_meal_mishmeret_2_yom_vav_2 As Single
        Dim hafsaka_mishmeret_2_yom_vav_2 As Single
        Dim hafsaka_meal_mishmeret_2_yom_vav_3 As Single
        Dim hafsaka_mishmeret_2_yom_vav_3 As Single

        Dim enable_hafsaka_mishmeret_2_yom_shabat As Byte
        Dim hafsaka_meal_mishmeret_2_yom_shabat_1 As Single
        Dim hafsaka_mishmeret_2_yom_shabat_1 As Single
        Dim hafsaka_meal_mishmeret_2_yom_shabat_2 As Single
        Dim hafsaka_mishmeret_2_yom_shabat_2 As Single
        Dim hafsaka_meal_mishmeret_2_yom_shabat_3 As Single
        Dim hafsaka_mishmeret_2_yom_shabat_3 As Single

        ''' <summary>
        ''' Erev_hag and hol_ha_moed each repeat the full from/to/full/ad/enable/break shape of the
        ''' yom_hol group.
        ''' </summary>
        Dim from_time_mishmeret_2_1_in_erev_hag As TTimeOnly
        Dim to_time_mishmeret_2_1_in_erev_hag As TTimeOnly
        Dim full_time_mishmeret_2_in_day_erev_hag As TTimeOnly
        Dim ad_mishmeret_2_1_erev_hag As TTimeOnlyLong
        Dim ad_mishmeret_2_2_erev_hag As TTimeOnlyLong
        Dim ad_mishmeret_2_3_erev_hag As TTimeOnlyLong
        Dim enable_hafsaka_mishmeret_2_erev_hag As Byte
        Dim hafsaka_meal_mishmeret_2_erev_hag_1 As Single
        Dim hafsaka_mishmeret_2_erev_hag_1 As Single
        Dim hafsaka_meal_mishmeret_2_erev_hag_2 As Single
        Dim hafsaka_mishmeret_2_erev_hag_2 As Single
        Dim hafsaka_meal_mishmeret_2_erev_hag_3 As Single
        Dim hafsaka_mishmeret_2_erev_hag_3 As Single

        Dim enable_hafsaka_mishmeret_2_in_hag As Byte
        Dim hafsaka_meal_mishmeret_2_in_hag_1 As Single
        Dim hafsaka_mishmeret_2_in_hag_1 As Single
        Dim hafsaka_meal_mishmeret_2_in_hag_2 As Single
        Dim hafsaka_mishmeret_2_in_hag_2 As Single
        Dim hafsaka_meal_mishmeret_2_in_hag_3 As Single
        Dim hafsaka_mishmeret_2_in_hag_3 As Single

        Dim from_time_mishmeret_2_1_in_hol_ha_moed As TTimeOnly
        Dim to_time_mishmeret_2_1_in_hol_ha_moed As TTimeOnly
        Dim full_time_mishmeret_2_in_hol_ha_moed As TTimeOnly
        Dim ad_mishmeret_2_1_hol_ha_moed As TTimeOnlyLong
        Dim ad_mishmeret_2_2_hol_ha_moed As TTimeOnlyLong
        Dim ad_mishmeret_2_3_hol_ha_moed As TTimeOnlyLong
        Dim enable_hafsaka_mishmeret_2_hol_ha_moed As Byte
        Dim hafsaka_meal_mishmeret_2_hol_ha_moed_1 As Single
        Dim hafsaka_mishmeret_2_hol_ha_moed_1 As Single
        Dim hafsaka_meal_mishmeret_2_hol_ha_moed_2 As Single
        Dim hafsaka_mishmeret_2_hol_ha_moed_2 As Single
        Dim hafsaka_meal_mishmeret_2_hol_ha_moed_3 As Single
        Dim hafsaka_mishmeret_2_hol_ha_moed_3 As Single

        ''' <summary>
        ''' from_time_erev_in_day_hol has no "_1" in its name, unlike the other erev windows.
        ''' </summary>
        Dim from_time_erev_in_day_hol As TTimeOnly
        Dim to_time_erev_in_day_hol As TTimeOnly
        Dim from_time_erev_1_in_day_yom_vav As TTimeOnly
        Dim to_time_erev_1_in_day_yom_vav As TTimeOnly
        Dim from_time_erev_1_in_erev_hag As TTimeOnly
        Dim to_time_erev_1_in_erev_hag As TTimeOnly
        Dim from_time_erev_1_in_hol_ha_moed As TTimeOnly
        Dim to_time_erev_1_in_hol_ha_moed As TTimeOnly

        ''' <summary>
        ''' Each six-field block gives from/to pairs for the boker, 2 and erev shifts of one day
        ''' variant, always in that order. The blocks run yom_hol, yom_vav, shabat, erev_hag, hag
        ''' and hol_hamoed. Note that the spelling here is hol_hamoed, not hol_ha_moed.
        ''' </summary>
        Dim mishmeret_from_boker_in_day_hol As TTimeOnly
        Dim mishmeret_to_boker_in_day_hol As TTimeOnly
        Dim mishmeret_from_2_in_day_hol As TTimeOnly
        Dim mishmeret_to_2_in_day_hol As TTimeOnly
        Dim mishmeret_from_erev_in_day_hol As TTimeOnly
        Dim mishmeret_to_erev_in_day_hol As TTimeOnly

        Dim mishmeret_from_boker_in_yom_vav As TTimeOnly
        Dim mishmeret_to_boker_in_yom_vav As TTimeOnly
        Dim mishmeret_from_2_in_yom_vav As TTimeOnly
        Dim mishmeret_to_2_in_yom_vav As TTimeOnly
        Dim mishmeret_from_erev_in_yom_vav As TTimeOnly
        Dim mishmeret_to_erev_in_yom_vav As TTimeOnly

        Dim mishmeret_from_boker_in_shabat As TTimeOnly
        Dim mishmeret_to_boker_in_shabat As TTimeOnly
        Dim mishmeret_from_2_in_shabat As TTimeOnly
        Dim mishmeret_to_2_in_shabat As TTimeOnly
        Dim mishmeret_from_erev_in_shabat As TTimeOnly
        Dim mishmeret_to_erev_in_shabat As TTimeOnly

        Dim mishmeret_from_boker_in_erev_hag As TTimeOnly
        Dim mishmeret_to_boker_in_erev_hag As TTimeOnly
        Dim mishmeret_from_2_in_erev_hag As TTimeOnly
        Dim mishmeret_to_2_in_erev_hag As TTimeOnly
        Dim mishmeret_from_erev_in_erev_hag As TTimeOnly
        Dim mishmeret_to_erev_in_erev_hag As TTimeOnly

        Dim mishmeret_from_boker_in_hag As TTimeOnly
        Dim mishmeret_to_boker_in_hag As TTimeOnly
        Dim mishmeret_from_2_in_hag As TTimeOnly
        Dim mishmeret_to_2_in_hag As TTimeOnly
        Dim mishmeret_from_erev_in_hag As TTimeOnly
        Dim mishmeret_to_erev_in_hag As TTimeOnly

        Dim mishmeret_from_boker_in_hol_hamoed As TTimeOnly
        Dim mishmeret_to_boker_in_hol_hamoed As TTimeOnly
        Dim mishmeret_from_2_in_hol_hamoed As TTimeOnly
        Dim mishmeret_to_2_in_hol_hamoed As TTimeOnly
        Dim mishmeret_from_erev_in_hol_hamoed As TTimeOnly
        Dim mishmeret_to_erev_in_hol_hamoed As TTimeOnly

#Region "Performance Change Project #4 - Reserved from 26 bytes down to 443 bytes, from 195 available at offset 770"
        ''' <summary>
        ''' Padding at the end of the record. Initialize sets its length, and changing that length
        ''' changes the record's total size.
        ''' </summary>
        Public Reserved() As Byte
#End Region
        ''' <summary>
        ''' Allocates only the two array fields. ReDim without Preserve discards existing contents,
        ''' so calling this on a filled record clears those arrays while leaving the scalar fields
        ''' untouched.
        ''' </summary>
        Public Sub Initialize()
            ReDim shaot_nosafot_hodshi(3)
            ' Array.Initialize does not run a structure's own Initialize Sub. Each element keeps
            ' the zeroed default that ReDim gave it.
            shaot_nosafot_hodshi.Initialize()

#Region "Performance Change Project #4 - Reserved from 26 bytes down to 443 bytes, from 195 available at offset 770"
            ' Upper bound 442 gives 443 bytes, indices 0 to 442.
            ReDim Reserved(HESKEM_AVODA3_RESERVED)
            Reserved.Initialize()
#End Region
        End Sub
    End Structure

    ''' <summary>
    ''' Per-worker contact fields, each stored as a Byte buffer with a Byte field declared just
    ''' before it. A Byte can hold only 0 to 255. Buffer sizes are fixed by Initialize, not by the
    ''' declarations.
    ''' </summary>
    Public Structure TWorker_params_2
        Dim phone_baitLen As Byte
        Public phone_bait() As Byte
        Dim pelefonLen As Byte
        Public pelefon() As Byte
        Dim ktovetLen As Byte
        Public ktovet() As Byte
        Dim taarih_ledaLen As Byte
        Public taarih_leda() As Byte
        Dim pratim_nosafimLen As Byte    'Additional person data fields
        Public pratim_nosafim() As Byte
        Dim tafkidLen As Byte
        Public tafkid() As Byte
        Dim mahlakaLen As Byte
        Public mahlaka() As Byte
        Public Reserved() As Byte
        Public Sub Initialize()
            ' Each ReDim uses size minus one as its upper bound, so phone_bait gets 15 bytes at
            ' indices 0 to 14. The buffers total 15+15+33+9+17+15+15+2 = 121 bytes. Adding the
            ' seven Len bytes gives 128.
            ReDim phone_bait(15 - 1)
            phone_bait.Initialize()
            ReDim pelefon(15 - 1)
            pelefon.Initialize()
            ReDim ktovet(33 - 1)
            ktovet.Initialize()
            ReDim taarih_leda(9 - 1)
            taarih_leda.Initialize()
            ReDim pratim_nosafim(17 - 1)
            pratim_nosafim.Initialize()
            ReDim tafkid(15 - 1)
            tafkid.Initialize()
            ReDim mahlaka(15 - 1)
            mahlaka.Initialize()
            ReDim Reserved(WORKER_PARAMS_2_RESERVED)
            Reserved.Initialize()

        End Sub
    End Structure

    ''' <summary>
    ''' E-mail sending settings as fixed-size Byte buffers. Five of them pair with a Len byte, and
    ''' memo_str does too. The buffers total 801 bytes: 51+129+41+51+51+5+256+5+5+207. The seven
    ''' single-Byte fields raise that to 808.
    ''' </summary>
    Public Structure THagdarotEMail

        Dim shem_sholeahLen As Byte
        Public shem_sholeah() As Byte
        Dim email_shel_sholeahLen As Byte
        Public email_shel_sholeah() As Byte
        Dim sharat_doar_smtpLen As Byte
        Public sharat_doar_smtp() As Byte
        Dim mishtameshLen As Byte
        Public mishtamesh() As Byte
        Dim seismaLen As Byte
        Public seisma() As Byte
        ''' <summary>
        ''' A lone Byte with no buffer of its own. It sits between the seisma pair and reserved_2,
        ''' so inserting fields here shifts everything after it.
        ''' </summary>
        Dim authentication As Byte
        Public reserved_2() As Byte
        Dim memo_strLen As Byte
        Public memo_str() As Byte
        ''' <summary>
        ''' These two 5-byte buffers have no Len field, unlike the text buffers above.
        ''' </summary>
        Public sug_file_to_transmit() As Byte
        Public sug_sharat_doar_smtp() As Byte
        Public reserved() As Byte
        Public Sub Initialize()
            ReDim shem_sholeah(51 - 1)
            shem_sholeah.Initialize()
            ReDim email_shel_sholeah(129 - 1)
            email_shel_sholeah.Initialize()
            ReDim sharat_doar_smtp(41 - 1)
            sharat_doar_smtp.Initialize()
            ReDim mishtamesh(51 - 1)
            mishtamesh.Initialize()
            ReDim seisma(51 - 1)
            seisma.Initialize()
            ReDim reserved_2(5 - 1)
            reserved_2.Initialize()
            ReDim memo_str(256 - 1)
            memo_str.Initialize()
            ReDim sug_file_to_transmit(5 - 1)
            sug_file_to_transmit.Initialize()
            ReDim sug_sharat_doar_smtp(5 - 1)
            sug_sharat_doar_smtp.Initialize()
            ReDim reserved(RESERVED_HAGDAROT_EMAIL)
            reserved.Initialize()
        End Sub
    End Structure

    ''' <summary>
    ''' Public SByte and UShort members are not CLS-compliant types, which is what the attribute
    ''' acknowledges. SByte fields hold -128 to 127 and index_floating_absolute holds 0 to 65535.
    ''' Initialize sizes email to 41 bytes and Reserved to 8 bytes.
    ''' </summary>
    <CLSCompliant(False)>
    Public Structure TWorker_params_3
        Public emailLen As Byte
        Public email() As Byte
        Public sug_doh As SByte
        Public sug_kovets As SByte
        Public b_ZihujBeDivuahTelefoni_W3 As Byte
        Public index_floating_absolute As UShort
        Public Reserved() As Byte
        Public Sub Initialize()
            ReDim email(41 - 1)
            email.Initialize()
            ReDim Reserved(RESERVED_WORKER_PARAMS_3)
            Reserved.Initialize()

        End Sub
    End Structure
    ''' <summary>
    ''' One Len-prefixed 9-byte buffer plus 12 reserved bytes, 22 bytes in all once the Len byte is
    ''' counted.
    ''' </summary>
    Public Structure TWorker_params_4
        Dim ereh_sinunLen As Byte
        Public ereh_sinun() As Byte
        Public Reserved() As Byte
        Public Sub Initialize()
            ReDim ereh_sinun(9 - 1)
            ereh_sinun.Initialize()
            ReDim Reserved(RESERVED_WORKER_PARAMS_4)
            Reserved.Initialize()
        End Sub
    End Structure
    ''' <summary>
    ''' Per-company settings; TInitRecord keeps one entry per company in sahar_hevrot.
    ''' program_sahar_number is a 4-byte Integer, and TSetupRecord also has a field with the same
    ''' name.
    ''' </summary>
    Public Structure TSaharHevrot
        Dim b_HaavaraBeNifradLeTohnatSahar As Byte
        Dim program_sahar_number As Integer
        Dim rehiv_sahar_rama_basis As Byte
        Dim rehiv_sahar_rama_0_100ps As Byte
        Dim rehiv_sahar_rama_1_125ps As Byte
        Dim rehiv_sahar_rama_2_150ps As Byte
        Dim rehiv_sahar_rama_3_200ps As Byte
        Dim rehiv_sahar_nesiot As Byte
        Public reserved() As Byte
        Public Sub Initialize()
            ReDim reserved(RESERVED_SAHAR_HEVROT)
            reserved.Initialize()

        End Sub
    End Structure
    ''' <summary>
    ''' Two byte grids share a second dimension of 12. erehey_sinun is 10 by 12 (120 bytes) and
    ''' color_sinun is 5 by 12 (60 bytes). detection_of_old_version is declared after both grids.
    ''' </summary>
    Public Structure TSimunTsvaim
        Dim sinun_tsvaim_le_oved As Byte
        Public erehey_sinun(,) As Byte
        Public color_sinun(,) As Byte
        Dim detection_of_old_version As Byte

        Public reserved() As Byte
        Public Sub Initialize()
            ' Both dimensions use the size-minus-one form, so upper bounds 9 and 11 give 10 rows
            ' of 12.
            ReDim erehey_sinun(10 - 1, 12 - 1)
            erehey_sinun.Initialize()
            ReDim color_sinun(5 - 1, 12 - 1)
            color_sinun.Initialize()

            ReDim reserved(MAX_RESERVED_SIMUN_TSVAIM)
            reserved.Initialize()
        End Sub
    End Structure

    ''' <summary>
    ''' Program-wide setup: three 256-byte path buffers with Len bytes, two tables of 24
    ''' TReportTable entries each, many single-Byte flags and Integer font sizes. There is also a
    ''' 135-byte buffer and 867 reserved bytes. A Byte Len field holds at most 255.
    ''' </summary>
    Public Structure TSetupRecord
        Public WorkingFilePathLen As Byte
        Public WorkingFilePath() As Byte
        Public WorkingBackupFilePathLen As Byte
        Public WorkingBackupFilePath() As Byte
        Public program_pay_pathLen As Byte
        Public program_pay_path() As Byte


        Public program_sahar_number As Integer

        ' Reports
        Public company_number As Integer ' This is the company number for which the report is designed
        ''' <summary>
        ''' Initialize sizes this to 24 entries, indices 0 to 23, the same as ReportTable2. The
        ''' elements keep zeroed defaults, because Array.Initialize does not run TReportTable's own
        ''' Initialize.
        ''' </summary>
        Public ReportTable1() As TReportTable

        Public doh_mefurat_to_excell As Byte
        Public b_bitul_horadat_tnuot As Byte ' Default is 0, if 1 then "Bitul horat tnuyot" exists.
        Public b_read_transactions_on_startup As Byte
        Public rehiv_sahar_rama_1_125ps_klali As Byte
        Public rehiv_sahar_rama_2_150ps_klali As Byte
        Public rehiv_sahar_rama_3_200ps_klali As Byte

        ''' <summary>
        ''' The b_-prefixed Byte fields act as on/off values, as the existing comment on
        ''' b_bitul_horadat_tnuot describes.
        ''' </summary>
        Public b_simun_idkun_shaa_be_ofen_yadani As Byte
        Public yom_hathala_hodesh As Byte
        Public type_connection_with_shaon As Byte
        Public b_simun_mishmeret_laila As Byte

        Public b_bitul_bdikat_girsa_hadasha As Byte

        Public b_AllowMascorot As Byte

        Public b_UseColors As Byte

        Public b_DoAutoBackup As Byte
        ''' <summary>
        ''' Stored as a Byte, so the spacing between backups can only be 0 to 255.
        ''' </summary>
        Public DiffDaysBetweenBackups As Byte
        Public DefaultReportViewMode As Byte ' 0 - preview 1 - fazal
        Public rehiv_sahar_rama_0_100ps_klali As Byte
        ''' <summary>
        ''' The font sizes are 4-byte Integers, not Bytes like the neighbouring settings.
        ''' </summary>
        Public font_size_tafritim As Integer ' Font size for criteria at reports


        Public font_size_ragil As Integer ' Font size for criteria at screen forms
        Public font_size_resolutsia_gvoha As Integer

        Public b_hatsagat_code_oved As Byte
        Public b_hafradat_ovdim_lo_peilim As Byte
        Public b_sikum_esroni As Byte

        Public ReportTable2() As TReportTable

        'APRIL
        Public b_EtsiratKovetsNohehut As Byte

        'JUNE 2004
        Public rehiv_sahar_rama_basis_klali As Byte
        ''' <summary>
        ''' Initialize sizes this to 135 bytes.
        ''' </summary>
        Public report_rehiv_sahar_le_tohnat_sahar() As Byte

        Public rehiv_sahar_nesiot_klali As Byte
        Public font_size_for_print1 As Integer


        'Oct 2004
        Public b_simun_divuah_telephony As Byte ' Sem simun (1) enable telephony, default=0
        Public Reserved() As Byte
        ''' <summary>
        ''' ReDim discards any existing path text and report tables, so calling this on a loaded
        ''' record resets them.
        ''' </summary>
        Public Sub Initialize()
            ReDim WorkingFilePath(256 - 1)
            WorkingFilePath.Initialize()
            ReDim WorkingBackupFilePath(256 - 1)
            WorkingBackupFilePath.Initialize()
            ReDim program_pay_path(256 - 1)
            program_pay_path.Initialize()
            ' The doubled parentheses do not change anything: the upper bound is 23, giving 24
            ' entries.
            ReDim ReportTable1(REPORT_TABLE_ITEMS_NUMBER1)
            ReportTable1.Initialize()
            ReDim ReportTable2(REPORT_TABLE_ITEMS_NUMBER2)
            ReportTable2.Initialize()
            ReDim report_rehiv_sahar_le_tohnat_sahar(135 - 1)
            report_rehiv_sahar_le_tohnat_sahar.Initialize()
            ReDim Reserved(SETUP_REC_RESERVED)
            Reserved.Initialize()
        End Sub
    End Structure

#Region "Performance Change Project #5 - Change Variables length"
    ''' <summary>
    ''' Root record that nests the other records. It holds per-worker arrays (Workers_params and
    ''' Worker_params_2 to 4), per-company arrays sized by MAX_HEVROT, and the nested
    ''' SetupRecord, HagdarotEMail and Simun_tsvaim. Because it is a Structure, assigning it copies
    ''' only the array references, so two copies share and change the same buffers.
    ''' </summary>
    <CLSCompliant(False)>
    Public Structure TInitRecord
        Dim SetupFileVersionLen As Byte
        Public SetupFileVersion() As Byte
        ''' <summary>
        ''' A nested value. Its path buffers and report tables are allocated only by calling its own
        ''' Initialize.
        ''' </summary>
        Dim SetupRecord As TSetupRecord
        Public Workers_params() As TWorker_params
        Dim Use_passwordsLen As Byte
        Public Use_passwords() As Byte ' If higher than one - Personal codes should be used
        Public Available_contracts_rec1_1_10() As THeskem_avoda

        Dim Firma_nameLen As Byte
        ''' <summary>
        ''' The elements are Char, not Byte like the other text buffers. Code that copies between
        ''' them must convert.
        ''' </summary>
        Public Firma_name() As Char 'Title, only for printing the company name
        Dim Postfix_spec_workerLen As Byte
        Public Postfix_spec_worker() As Byte 'This is the "postfix" string in reports with entire company checks mark
        Dim Postfix_spec_dayLen As Byte 'This is the "postfix" string in reports with entire company checks mark
        Public Postfix_spec_day() As Byte
        Dim b_haluka_lefi_hevrot As Byte
        ''' <summary>
        ''' A two-dimensional byte grid of 22 rows by one column per company slot, with the column
        ''' count taken from MAX_HEVROT.
        ''' </summary>
        Public ShemotOfHevrot(,) As Byte
        Dim last_choosed_hevra As Byte

        'Oct 2004
        Public Available_contracts_2_rec1_1_10() As THeskem_Avoda_2
        'Oct 2004
        Dim code_lakoahLen As Byte
        Public code_lakoah() As Byte
        Dim sof_ahraiutLen As Byte
        Public sof_ahraiut() As Byte
        Dim phone1_rishum_telefoniLen As Byte
        Public phone1_rishum_telefoni() As Byte
        Dim email_rishum_telefoniLen As Byte
        Public email_rishum_telefoni() As Byte
        Public Available_contracts_3_rec1_1_10() As THeskem_Avoda_3
        Public Worker_params_2() As TWorker_params_2

        ''' <summary>
        ''' Like SetupRecord and Simun_tsvaim, this nested value gets its buffers only from its own
        ''' Initialize.
        ''' </summary>
        Public HagdarotEMail As THagdarotEMail
        Public Worker_params_3() As TWorker_params_3


        Public b_hitalem_mi_cartisim_lo_meshujahim As Byte
        Public b_hatseg_shvui As Byte
        Public JBREG_mishtamesh_be_divuah_telefoni As Integer
        Public JBREG_max_IVR_workers As Integer  ' Maximum workers for IVR reports in telephony
        Public b_hadpasa_shahor_lavan As Byte
        Public Worker_params_4() As TWorker_params_4
        Public sahar_hevrot() As TSaharHevrot
        Public Simun_tsvaim As TSimunTsvaim
        Public colors_of_hevrot(,) As Byte
        Public b_lo_lishol_shuv_teinat_tablat_iruim_from_internet_automati As Byte
        Public b_DontAddIruimInYomi As Byte
        Public MATCHTHRESHOLD As Byte
        Public ReservedPC() As Byte
        ''' <summary>
        ''' Allocates every array in the record with ReDim, which discards any existing contents.
        ''' Call it before filling the record, not after.
        ''' </summary>
        Public Sub Initialize()

            ' These two do not use the size-minus-one form: upper bound 5 gives 6 bytes, and
            ' Use_passwords(2) gives 3.
            ReDim SetupFileVersion(5)

            ReDim Workers_params(WORKERS_QUANTITY)
            Dim cnt As Integer
            ' The loop calls each element's own Initialize Sub, which neither ReDim nor
            ' Array.Initialize does. This is what allocates the worker buffers inside these
            ' elements.
            For cnt = 0 To WORKERS_QUANTITY - 1
                Workers_params(cnt).Initialize()
            Next

            ReDim Use_passwords(2)

            ReDim Available_contracts_rec1_1_10(OLD_HESKEMEI_AVODA_QUANTITY)
            ' Only indices 0 to 9 get their own Initialize.
            For cnt = 0 To OLD_HESKEMEI_AVODA_QUANTITY - 1
                Available_contracts_rec1_1_10(cnt).Initialize()
            Next
            ReDim Firma_name(51 - 1)
            ReDim Postfix_spec_worker(51 - 1)
            ReDim Postfix_spec_day(51 - 1)
            ReDim ShemotOfHevrot(22 - 1, MAX_HEVROT)
            ShemotOfHevrot.Initialize()

            ReDim Available_contracts_2_rec1_1_10(OLD_HESKEMEI_AVODA_QUANTITY)
            ' Unlike the loops above, this leaves each THeskem_Avoda_2 element at the zeroed
            ' default from ReDim.
            Available_contracts_2_rec1_1_10.Initialize()

            ReDim code_lakoah(11 - 1)
            code_lakoah.Initialize()

            ReDim sof_ahraiut(9 - 1)
            sof_ahraiut.Initialize()

            ReDim phone1_rishum_telefoni(21 - 1)
            phone1_rishum_telefoni.Initialize()

            ReDim email_rishum_telefoni(31 - 1)
            email_rishum_telefoni.Initialize()

            ReDim Available_contracts_3_rec1_1_10(OLD_HESKEMEI_AVODA_QUANTITY)
            Available_contracts_3_rec1_1_10.Initialize()
            ' Worker_params_2, 3 and 4 use upper bound 200, like Workers_params. Array.Initialize
            ' leaves their element buffers unallocated.
            ReDim Worker_params_2(WORKERS_QUANTITY)
            Worker_params_2.Initialize()
            ReDim Worker_params_3(WORKERS_QUANTITY)
            Worker_params_3.Initialize()
            ReDim Worker_params_4(WORKERS_QUANTITY)
            Worker_params_4.Initialize()
            ReDim sahar_hevrot(MAX_HEVROT)
            sahar_hevrot.Initialize()
            ReDim colors_of_hevrot(5 - 1, MAX_HEVROT)
            colors_of_hevrot.Initialize()

            ' 13128 bytes of trailing padding, the largest single buffer in the module.
            ReDim ReservedPC(INIT_REC_RESERVED)
            ReservedPC.Initialize()
        End Sub
    End Structure
#End Region

    ''' <summary>
    ''' Phone identification settings. There are three Len-prefixed buffers (33, 21 and 21 bytes),
    ''' two Int32 values, four TKnisaYetsia entries each for Knisot and Yetsiot, and 601 reserved
    ''' bytes.
    ''' </summary>
    Public Structure TSavePhoneRec
        Dim email_oved_2_reservedLen As Byte
        Public email_oved_2_reserved() As Byte
        Dim mispar_telephone_le_zihuj3Len As Byte
        Public mispar_telephone_le_zihuj3() As Byte
        Dim mispar_telephone_le_zihuj4_reservedLen As Byte
        Public mispar_telephone_le_zihuj4_reserved() As Byte
        Public code_zihuj_shaon As Int32

        Public b_bdikat_code_mi_shaon As Byte
        Public seismat_mishtamesh As Int32

        'Oct 2004
        Public Knisot() As TKnisaYetsia
        Public Yetsiot() As TKnisaYetsia
        Public Reserved() As Byte
        Public Sub Initialize()
            ReDim email_oved_2_reserved(33 - 1)
            email_oved_2_reserved.Initialize()
            ReDim mispar_telephone_le_zihuj3(21 - 1)
            mispar_telephone_le_zihuj3.Initialize()
            ReDim mispar_telephone_le_zihuj4_reserved(21 - 1)
            mispar_telephone_le_zihuj4_reserved.Initialize()
            ' Knisot and Yetsiot each get four entries, indices 0 to 3, so entry and exit lists
            ' line up index for index.
            ReDim Knisot(4 - 1)
            Knisot.Initialize()
            ReDim Yetsiot(4 - 1)
            Yetsiot.Initialize()
            ReDim Reserved(601 - 1)
            Reserved.Initialize()

        End Sub
    End Structure


    ''' <summary>
    ''' Four phone slots share one shape: a Len byte, a 13-byte buffer and two flag Bytes. A 13-byte
    ''' Code_zihuj and 24 reserved bytes follow. b_ShimushGamBeHagdarotIVRKlaliot defaults to 0, as
    ''' its existing comment says.
    ''' </summary>
    Public Structure TIVRRec
        Dim b_ShimushGamBeHagdarotIVRKlaliot As Byte ' Default 0 False
        Dim Phone1Len As Byte
        Public Phone1() As Byte
        Dim b_hakladat_tz_code_zihuj_1 As Byte
        Dim b_haklata_kolit_1 As Byte
        Dim Phone2Len As Byte
        Public Phone2() As Byte
        Dim b_hakladat_tz_code_zihuj_2 As Byte
        Dim b_haklata_kolit_2 As Byte
        Dim Phone3Len As Byte
        Public Phone3() As Byte
        Dim b_hakladat_tz_code_zihuj_3 As Byte
        Dim b_haklata_kolit_3 As Byte
        Dim Phone4Len As Byte
        Public Phone4() As Byte
        Dim b_hakladat_tz_code_zihuj_4 As Byte
        Dim b_haklata_kolit_4 As Byte
        Dim Code_zihujLen As Byte
        Public Code_zihuj() As Byte
        Public Reserved_TIVRRec() As Byte
        Public Sub Initialize()
            ' The extra parentheses are redundant: upper bound 12 gives 13 bytes, the same as
            ' Code_zihuj below.
            ReDim Phone1((13 - 1))
            Phone1.Initialize()
            ReDim Phone2((13 - 1))
            Phone2.Initialize()
            ReDim Phone3((13 - 1))
            Phone3.Initialize()
            ReDim Phone4((13 - 1))
            Phone4.Initialize()
            ReDim Code_zihuj(13 - 1)
            Code_zihuj.Initialize()
            ReDim Reserved_TIVRRec(MAX_Reserved_TIVRRec)
            Reserved_TIVRRec.Initialize()

        End Sub
    End Structure

    ''' <summary>
    ''' One entry of the ExtraDivuahTbl table in THeskem_Avoda_4: a flag Byte, two TTimeOnly values
    ''' and 23 reserved bytes.
    ''' </summary>
    Public Structure ExtraDivuahRecType
        Dim b_NoHoserForDivuah As Byte
        Dim ForcedHoserForDivuah As TTimeOnly ' For Divuah only, lowers with this time
        Dim shaat_hathalat_avoda As TTimeOnly
        Public Reserved() As Byte
        Public Sub Initialize()
            ReDim Reserved(23 - 1)
            Reserved.Initialize()

        End Sub
    End Structure
    ' New version that will be used when adding the hafsaka fixed fields
    <CLSCompliant(False)>
    Public Structure THeskem_Avoda_4
        ''' <summary>
        ''' ExtraDivuahTbl gets 51 entries, indices 0 to 50. Array.Initialize does not allocate each
        ''' entry's Reserved buffer, so that buffer stays Nothing until the entry's own Initialize
        ''' runs.
        ''' </summary>
        Public ExtraDivuahTbl() As ExtraDivuahRecType
        Dim meuhad_rec As TMeuhadRec

        Public reserved() As Byte
        Public Sub Initialize()
            ReDim ExtraDivuahTbl(MAX_EXTRA_DIVUAHS)
            ExtraDivuahTbl.Initialize()


            ' 1013 reserved bytes pad the rest of the record.
            ReDim reserved(MAX_RESERVED_HESKEM_AVODA_4)
            reserved.Initialize()
        End Sub
    End Structure
    ''' <summary>
    ''' Per-worker correction rules. The Byte day counts limit each value to 0 to 255. The exit-3
    ''' rule uses a from/to TTimeOnly window and a result time.
    ''' </summary>
    Public Structure TWorkerTikunShaotExtra
        Dim days_for_tikun_entry1 As Byte
        Dim days_for_tikun_entry2 As Byte
        Dim days_for_tikun_entry3 As Byte
        Dim days_for_tikun_exit1 As Byte
        Dim days_for_tikun_exit2 As Byte
        Dim days_for_harigim As Byte
        Dim tikun_exit_3_mi_shaa As TTimeOnly
        Dim tikun_exit_3_ad_shaa As TTimeOnly

        Dim tikun_exit_3_result As TTimeOnly

        ''' <summary>
        ''' days_for_tikun_exit3 is declared after the exit-3 times instead of with the other day
        ''' counts. Keep this order so the fields that follow do not shift.
        ''' </summary>
        Dim days_for_tikun_exit3 As Byte
        Public Reserved() As Byte
        Public Sub Initialize()
            ' 9 reserved bytes, indices 0 to 8.
            ReDim Reserved(MAX_Reserved_TWorkerTikunShaotExtra)
            Reserved.Initialize()

        End Sub
    End Structure

    ''' <summary>
    ''' A fixed per-worker remark: a Len byte and a 29-byte buffer, padded by 17 reserved bytes, 47
    ''' bytes in all.
    ''' </summary>
    Public Structure TWorkerExtraRec5
        Dim FixedRemarkForWorkerLen As Byte
        Public FixedRemarkForWorker() As Byte
        Public Reserved_WorkerExtraRec5() As Byte
        Public Sub Initialize()
            ReDim FixedRemarkForWorker(29 - 1)
            FixedRemarkForWorker.Initialize()

#Region "Decrease the reserved bytes to reserve bytes at offset 770"
            ' Shrinking or growing this padding changes the record's total size.
            ReDim Reserved_WorkerExtraRec5(MAX_Reserved_WorkerExtraRec5)
            Reserved_WorkerExtraRec5.Initialize()
#End Region
        End Sub
    End Structure

End Module
