Imports CylaRia
Namespace Global.App.Text
Partial Friend Class StringTable
    ''' <summary>
    ''' Slots are indexed by entry number, and this file reads 3584 through 3806, so the array must
    ''' be allocated with at least 3807 elements before any getter runs. If it is not, each call
    ''' throws instead of decoding.
    ''' </summary>
    Friend Shared Cache As String()

    ''' <summary>
    ''' Every getter follows the same rule: return the cached slot when it is not Nothing, otherwise
    ''' call DecodeString with the entry number, a start offset and a length. `If` short-circuits,
    ''' so DecodeString runs only when the slot is Nothing. This getter does no locking, so two
    ''' threads that both find the slot empty will each call DecodeString.
    ''' </summary>
    Public Shared Function GetString3584() As String
        ' Worked numbers: entry 3584 covers 33 positions starting at 122629, so it ends at 122661.
        ' The next entry starts at 122629 + 33 = 122662.
        Return If(Cache(3584), DecodeString(3584, 122629, 33))
    End Function

    ''' <summary>
    ''' The first argument to DecodeString and the Cache index must both equal the number in the
    ''' method name. If a copied getter keeps a stale number, it returns another entry's text and
    ''' fills the wrong slot.
    ''' </summary>
    Public Shared Function GetString3585() As String
        ' Entries in this file sit back to back: each start offset equals the previous start plus
        ' the previous length, for example 122662 + 11 = 122673 for the next entry.
        Return If(Cache(3585), DecodeString(3585, 122662, 11))
    End Function

    Public Shared Function GetString3586() As String
        ' Length 4 is short, but the chain still holds: 122673 + 4 = 122677, exactly where 3587
        ' starts, so no position between the two entries is skipped or read twice.
        Return If(Cache(3586), DecodeString(3586, 122673, 4))
    End Function

    Public Shared Function GetString3587() As String
        ' The cache check runs first, so a slot that already holds a string is returned without
        ' using the start 122677 or the length 33. Those two numbers matter only on a call that
        ' finds the slot Nothing.
        Return If(Cache(3587), DecodeString(3587, 122677, 33))
    End Function

    Public Shared Function GetString3588() As String
        ' Lengths 37 and 57 alternate from 3588 through 3593: 122710 + 37 = 122747, 122747 + 57 =
        ' 122804, 122804 + 37 = 122841, and so on. Changing any one length shifts every later
        ' start in the run.
        Return If(Cache(3588), DecodeString(3588, 122710, 37))
    End Function

    Public Shared Function GetString3589() As String
        ' 3589 covers 122747 through 122803. If its length became 56 while 3590 kept its start of
        ' 122804, position 122803 would fall between the two entries, and no getter would pass it
        ' to DecodeString.
        Return If(Cache(3589), DecodeString(3589, 122747, 57))
    End Function

    Public Shared Function GetString3590() As String
        ' The start 122804 is written as a literal here and is not computed from 3589, so the
        ' chain stays correct only while both literals are edited together.
        Return If(Cache(3590), DecodeString(3590, 122804, 37))
    End Function

    Public Shared Function GetString3591() As String
        ' 3591 has the same length of 57 as 3589, but it starts at 122841. Equal lengths never
        ' mean shared positions, because each entry carries its own start offset.
        Return If(Cache(3591), DecodeString(3591, 122841, 57))
    End Function

    Public Shared Function GetString3592() As String
        Return If(Cache(3592), DecodeString(3592, 122898, 37))
    End Function

    Public Shared Function GetString3593() As String
        ' 3593 closes the alternating run: 122935 + 57 = 122992, where 3594 begins with length 27
        ' and breaks the 37/57 pattern.
        Return If(Cache(3593), DecodeString(3593, 122935, 57))
    End Function

    Public Shared Function GetString3594() As String
        Return If(Cache(3594), DecodeString(3594, 122992, 27))
    End Function

    Public Shared Function GetString3595() As String
        ' 123019 + 17 = 123036, the start of 3596. 3596 then covers 16 positions and ends at
        ' 123051, one before 3597's start of 123052.
        Return If(Cache(3595), DecodeString(3595, 123019, 17))
    End Function

    Public Shared Function GetString3596() As String
        Return If(Cache(3596), DecodeString(3596, 123036, 16))
    End Function

    ''' <summary>
    ''' Lengths differ from entry to entry, so an offset cannot be computed from the entry number.
    ''' For example, 3597 starts at 123052 with length 49, and 3598 starts at 123052 + 49 = 123101.
    ''' </summary>
    Public Shared Function GetString3597() As String
        Return If(Cache(3597), DecodeString(3597, 123052, 49))
    End Function

    Public Shared Function GetString3598() As String
        Return If(Cache(3598), DecodeString(3598, 123101, 47))
    End Function

    Public Shared Function GetString3599() As String
        ' When DecodeString returns Nothing, the If expression hands that Nothing back to the
        ' caller unchanged, because the second operand is returned as is without any further
        ' check.
        Return If(Cache(3599), DecodeString(3599, 123148, 20))
    End Function

    Public Shared Function GetString3600() As String
        Return If(Cache(3600), DecodeString(3600, 123168, 12))
    End Function

    Public Shared Function GetString3601() As String
        Return If(Cache(3601), DecodeString(3601, 123180, 13))
    End Function

    Public Shared Function GetString3602() As String
        ' 3602 has length 60, so it covers 123193 through 123252, and 3603 starts at 123193 + 60 =
        ' 123253.
        Return If(Cache(3602), DecodeString(3602, 123193, 60))
    End Function

    Public Shared Function GetString3603() As String
        ' 3603 and 3604 both have length 5 but different starts, 123253 and 123258. The step of
        ' five between those starts is exactly the length of 3603.
        Return If(Cache(3603), DecodeString(3603, 123253, 5))
    End Function

    Public Shared Function GetString3604() As String
        Return If(Cache(3604), DecodeString(3604, 123258, 5))
    End Function

    Public Shared Function GetString3605() As String
        Return If(Cache(3605), DecodeString(3605, 123263, 6))
    End Function

    Public Shared Function GetString3606() As String
        ' 3606 ends at 123269 + 7 − 1 = 123275, so the long entry 3607 starts at 123276.
        Return If(Cache(3606), DecodeString(3606, 123269, 7))
    End Function

    ''' <summary>
    ''' 3607 and 3608 are among the longer entries, at 76 and 78 positions. 3607 covers 123276
    ''' through 123351, and 3608 begins at 123352.
    ''' </summary>
    Public Shared Function GetString3607() As String
        Return If(Cache(3607), DecodeString(3607, 123276, 76))
    End Function

    Public Shared Function GetString3608() As String
        Return If(Cache(3608), DecodeString(3608, 123352, 78))
    End Function

    Public Shared Function GetString3609() As String
        ' 3609, 3610 and 3611 share length 8, so their starts step evenly: 123430, 123438, 123446.
        ' The run ends at 123454, where the length-2 entry 3612 begins.
        Return If(Cache(3609), DecodeString(3609, 123430, 8))
    End Function

    Public Shared Function GetString3610() As String
        Return If(Cache(3610), DecodeString(3610, 123438, 8))
    End Function

    Public Shared Function GetString3611() As String
        Return If(Cache(3611), DecodeString(3611, 123446, 8))
    End Function

    ''' <summary>
    ''' Length 2 is the shortest in this file. The chain still holds around it: 123454 + 2 = 123456,
    ''' which is where 3613 starts.
    ''' </summary>
    Public Shared Function GetString3612() As String
        Return If(Cache(3612), DecodeString(3612, 123454, 2))
    End Function

    Public Shared Function GetString3613() As String
        Return If(Cache(3613), DecodeString(3613, 123456, 8))
    End Function

    ''' <summary>
    ''' Another length-2 entry: 123464 + 2 = 123466, the start of 3615.
    ''' </summary>
    Public Shared Function GetString3614() As String
        Return If(Cache(3614), DecodeString(3614, 123464, 2))
    End Function

    Public Shared Function GetString3615() As String
        ' After the length-2 entry 3614, 3615 jumps to length 50. It covers 123466 through 123515,
        ' and 3616 starts at 123516.
        Return If(Cache(3615), DecodeString(3615, 123466, 50))
    End Function

    Public Shared Function GetString3616() As String
        Return If(Cache(3616), DecodeString(3616, 123516, 32))
    End Function

    Public Shared Function GetString3617() As String
        Return If(Cache(3617), DecodeString(3617, 123548, 54))
    End Function

    Public Shared Function GetString3618() As String
        ' All three arguments are constants, so every call for entry 3618 asks DecodeString for
        ' the same start, 123602, and the same length, 31.
        Return If(Cache(3618), DecodeString(3618, 123602, 31))
    End Function

    Public Shared Function GetString3619() As String
        Return If(Cache(3619), DecodeString(3619, 123633, 8))
    End Function

    Public Shared Function GetString3620() As String
        ' 3620 covers 59 positions, 123641 through 123699, and 3621 starts at 123641 + 59 =
        ' 123700.
        Return If(Cache(3620), DecodeString(3620, 123641, 59))
    End Function

    Public Shared Function GetString3621() As String
        Return If(Cache(3621), DecodeString(3621, 123700, 35))
    End Function

    Public Shared Function GetString3622() As String
        Return If(Cache(3622), DecodeString(3622, 123735, 11))
    End Function

    Public Shared Function GetString3623() As String
        ' This getter reads Cache(3623) once per call and never stores into it. Whether later
        ' calls skip DecodeString depends on something else writing that slot.
        Return If(Cache(3623), DecodeString(3623, 123746, 13))
    End Function

    Public Shared Function GetString3624() As String
        Return If(Cache(3624), DecodeString(3624, 123759, 10))
    End Function

    Public Shared Function GetString3625() As String
        Return If(Cache(3625), DecodeString(3625, 123769, 5))
    End Function

    Public Shared Function GetString3626() As String
        ' 123774 + 19 = 123793, the start of 3627, whose length 6 carries the chain on to 123799.
        Return If(Cache(3626), DecodeString(3626, 123774, 19))
    End Function

    Public Shared Function GetString3627() As String
        Return If(Cache(3627), DecodeString(3627, 123793, 6))
    End Function

    ''' <summary>
    ''' Length 3: 123799 + 3 = 123802, the start of 3629.
    ''' </summary>
    Public Shared Function GetString3628() As String
        Return If(Cache(3628), DecodeString(3628, 123799, 3))
    End Function

    Public Shared Function GetString3629() As String
        Return If(Cache(3629), DecodeString(3629, 123802, 5))
    End Function

    Public Shared Function GetString3630() As String
        ' 123802 + 5 = 123807 links 3629 to 3630. 3630 then spans 31 positions, through 123837.
        Return If(Cache(3630), DecodeString(3630, 123807, 31))
    End Function

    Public Shared Function GetString3631() As String
        Return If(Cache(3631), DecodeString(3631, 123838, 6))
    End Function

    Public Shared Function GetString3632() As String
        ' 3632 has length 40: 123844 + 40 = 123884, the start of 3633.
        Return If(Cache(3632), DecodeString(3632, 123844, 40))
    End Function

    Public Shared Function GetString3633() As String
        Return If(Cache(3633), DecodeString(3633, 123884, 12))
    End Function

    Public Shared Function GetString3634() As String
        Return If(Cache(3634), DecodeString(3634, 123896, 6))
    End Function

    Public Shared Function GetString3635() As String
        ' 3635 has length 57, as 3589, 3591 and 3593 do: 123902 + 57 = 123959, the start of 3636.
        Return If(Cache(3635), DecodeString(3635, 123902, 57))
    End Function

    Public Shared Function GetString3636() As String
        Return If(Cache(3636), DecodeString(3636, 123959, 24))
    End Function

    Public Shared Function GetString3637() As String
        Return If(Cache(3637), DecodeString(3637, 123983, 9))
    End Function

    Public Shared Function GetString3638() As String
        ' 3637 and 3638 both have length 9: 123983 + 9 = 123992, and 123992 + 9 = 124001, where
        ' 3639 begins.
        Return If(Cache(3638), DecodeString(3638, 123992, 9))
    End Function

    Public Shared Function GetString3639() As String
        Return If(Cache(3639), DecodeString(3639, 124001, 8))
    End Function

    Public Shared Function GetString3640() As String
        Return If(Cache(3640), DecodeString(3640, 124009, 44))
    End Function

    Public Shared Function GetString3641() As String
        ' 3640 through 3642 are three longer entries in a row, of 44, 48 and 45. Together they
        ' cover the 137 positions from 124009 through 124145.
        Return If(Cache(3641), DecodeString(3641, 124053, 48))
    End Function

    Public Shared Function GetString3642() As String
        Return If(Cache(3642), DecodeString(3642, 124101, 45))
    End Function

    Public Shared Function GetString3643() As String
        Return If(Cache(3643), DecodeString(3643, 124146, 21))
    End Function

    Public Shared Function GetString3644() As String
        Return If(Cache(3644), DecodeString(3644, 124167, 34))
    End Function

    Public Shared Function GetString3645() As String
        ' An exception thrown by DecodeString is not caught here. It reaches the caller, and this
        ' getter leaves Cache(3645) as it found it.
        Return If(Cache(3645), DecodeString(3645, 124201, 13))
    End Function

    Public Shared Function GetString3646() As String
        Return If(Cache(3646), DecodeString(3646, 124214, 6))
    End Function

    Public Shared Function GetString3647() As String
        Return If(Cache(3647), DecodeString(3647, 124220, 34))
    End Function

    Public Shared Function GetString3648() As String
        Return If(Cache(3648), DecodeString(3648, 124254, 41))
    End Function

    Public Shared Function GetString3649() As String
        ' 3649 starts at 124295 with length 18 and ends at 124312, so 3650 begins at 124313.
        Return If(Cache(3649), DecodeString(3649, 124295, 18))
    End Function

    Public Shared Function GetString3650() As String
        Return If(Cache(3650), DecodeString(3650, 124313, 22))
    End Function

    Public Shared Function GetString3651() As String
        Return If(Cache(3651), DecodeString(3651, 124335, 28))
    End Function

    Public Shared Function GetString3652() As String
        ' 3652, 3655 and 3657 all have length 46, starting at 124363, 124451 and 124515. The
        ' entries between them, of 23, 19 and 18, fill the chain: 124363 + 46 + 23 + 19 = 124451.
        Return If(Cache(3652), DecodeString(3652, 124363, 46))
    End Function

    Public Shared Function GetString3653() As String
        Return If(Cache(3653), DecodeString(3653, 124409, 23))
    End Function

    Public Shared Function GetString3654() As String
        Return If(Cache(3654), DecodeString(3654, 124432, 19))
    End Function

    Public Shared Function GetString3655() As String
        Return If(Cache(3655), DecodeString(3655, 124451, 46))
    End Function

    Public Shared Function GetString3656() As String
        Return If(Cache(3656), DecodeString(3656, 124497, 18))
    End Function

    Public Shared Function GetString3657() As String
        Return If(Cache(3657), DecodeString(3657, 124515, 46))
    End Function

    Public Shared Function GetString3658() As String
        Return If(Cache(3658), DecodeString(3658, 124561, 41))
    End Function

    Public Shared Function GetString3659() As String
        Return If(Cache(3659), DecodeString(3659, 124602, 19))
    End Function

    Public Shared Function GetString3660() As String
        Return If(Cache(3660), DecodeString(3660, 124621, 10))
    End Function

    Public Shared Function GetString3661() As String
        Return If(Cache(3661), DecodeString(3661, 124631, 41))
    End Function

    Public Shared Function GetString3662() As String
        ' 3661 and 3662 both use length 41: 124631 + 41 = 124672, and 124672 + 41 = 124713, the
        ' start of 3663.
        Return If(Cache(3662), DecodeString(3662, 124672, 41))
    End Function

    Public Shared Function GetString3663() As String
        Return If(Cache(3663), DecodeString(3663, 124713, 10))
    End Function

    Public Shared Function GetString3664() As String
        Return If(Cache(3664), DecodeString(3664, 124723, 17))
    End Function

    Public Shared Function GetString3665() As String
        ' 124740 + 38 = 124778, the start of 3666.
        Return If(Cache(3665), DecodeString(3665, 124740, 38))
    End Function

    Public Shared Function GetString3666() As String
        Return If(Cache(3666), DecodeString(3666, 124778, 34))
    End Function

    Public Shared Function GetString3667() As String
        Return If(Cache(3667), DecodeString(3667, 124812, 12))
    End Function

    Public Shared Function GetString3668() As String
        Return If(Cache(3668), DecodeString(3668, 124824, 6))
    End Function

    Public Shared Function GetString3669() As String
        Return If(Cache(3669), DecodeString(3669, 124830, 34))
    End Function

    Public Shared Function GetString3670() As String
        ' 3670 has length 54, so it covers 124864 through 124917, and 3671 starts at 124918.
        Return If(Cache(3670), DecodeString(3670, 124864, 54))
    End Function

    Public Shared Function GetString3671() As String
        Return If(Cache(3671), DecodeString(3671, 124918, 41))
    End Function

    Public Shared Function GetString3672() As String
        Return If(Cache(3672), DecodeString(3672, 124959, 16))
    End Function

    Public Shared Function GetString3673() As String
        Return If(Cache(3673), DecodeString(3673, 124975, 6))
    End Function

    Public Shared Function GetString3674() As String
        Return If(Cache(3674), DecodeString(3674, 124981, 8))
    End Function

    Public Shared Function GetString3675() As String
        ' 3673 through 3678 are short entries of 6, 8, 12, 14, 13 and 6 positions. 124975 + 59 =
        ' 125034, which is the start of 3679.
        Return If(Cache(3675), DecodeString(3675, 124989, 12))
    End Function

    Public Shared Function GetString3676() As String
        Return If(Cache(3676), DecodeString(3676, 125001, 14))
    End Function

    Public Shared Function GetString3677() As String
        Return If(Cache(3677), DecodeString(3677, 125015, 13))
    End Function

    Public Shared Function GetString3678() As String
        Return If(Cache(3678), DecodeString(3678, 125028, 6))
    End Function

    Public Shared Function GetString3679() As String
        ' 125034 + 45 = 125079, the start of 3680.
        Return If(Cache(3679), DecodeString(3679, 125034, 45))
    End Function

    Public Shared Function GetString3680() As String
        Return If(Cache(3680), DecodeString(3680, 125079, 20))
    End Function

    Public Shared Function GetString3681() As String
        Return If(Cache(3681), DecodeString(3681, 125099, 8))
    End Function

    Public Shared Function GetString3682() As String
        Return If(Cache(3682), DecodeString(3682, 125107, 13))
    End Function

    Public Shared Function GetString3683() As String
        Return If(Cache(3683), DecodeString(3683, 125120, 44))
    End Function

    Public Shared Function GetString3684() As String
        Return If(Cache(3684), DecodeString(3684, 125164, 15))
    End Function

    Public Shared Function GetString3685() As String
        ' 3685 and 3689 both have length 5, at 125179 and 125249. The 70 positions between those
        ' starts hold 3685 through 3688: 5 + 9 + 41 + 15 = 70.
        Return If(Cache(3685), DecodeString(3685, 125179, 5))
    End Function

    Public Shared Function GetString3686() As String
        Return If(Cache(3686), DecodeString(3686, 125184, 9))
    End Function

    Public Shared Function GetString3687() As String
        Return If(Cache(3687), DecodeString(3687, 125193, 41))
    End Function

    Public Shared Function GetString3688() As String
        Return If(Cache(3688), DecodeString(3688, 125234, 15))
    End Function

    Public Shared Function GetString3689() As String
        Return If(Cache(3689), DecodeString(3689, 125249, 5))
    End Function

    Public Shared Function GetString3690() As String
        Return If(Cache(3690), DecodeString(3690, 125254, 22))
    End Function

    Public Shared Function GetString3691() As String
        Return If(Cache(3691), DecodeString(3691, 125276, 12))
    End Function

    Public Shared Function GetString3692() As String
        ' 125288 + 46 = 125334, the start of 3693, whose length 7 takes it through 125340.
        Return If(Cache(3692), DecodeString(3692, 125288, 46))
    End Function

    Public Shared Function GetString3693() As String
        Return If(Cache(3693), DecodeString(3693, 125334, 7))
    End Function

    Public Shared Function GetString3694() As String
        Return If(Cache(3694), DecodeString(3694, 125341, 13))
    End Function

    Public Shared Function GetString3695() As String
        Return If(Cache(3695), DecodeString(3695, 125354, 20))
    End Function

    Public Shared Function GetString3696() As String
        Return If(Cache(3696), DecodeString(3696, 125374, 13))
    End Function

    Public Shared Function GetString3697() As String
        Return If(Cache(3697), DecodeString(3697, 125387, 17))
    End Function

    Public Shared Function GetString3698() As String
        Return If(Cache(3698), DecodeString(3698, 125404, 46))
    End Function

    Public Shared Function GetString3699() As String
        Return If(Cache(3699), DecodeString(3699, 125450, 14))
    End Function

    Public Shared Function GetString3700() As String
        ' From 3698 to 3716, lengths alternate between a value in the 40s and one in the teens.
        ' For example, 125450 + 14 = 125464 for 3700, and 125464 + 43 = 125507 for 3701.
        Return If(Cache(3700), DecodeString(3700, 125464, 43))
    End Function

    Public Shared Function GetString3701() As String
        Return If(Cache(3701), DecodeString(3701, 125507, 16))
    End Function

    Public Shared Function GetString3702() As String
        Return If(Cache(3702), DecodeString(3702, 125523, 45))
    End Function

    Public Shared Function GetString3703() As String
        Return If(Cache(3703), DecodeString(3703, 125568, 14))
    End Function

    Public Shared Function GetString3704() As String
        Return If(Cache(3704), DecodeString(3704, 125582, 43))
    End Function

    Public Shared Function GetString3705() As String
        Return If(Cache(3705), DecodeString(3705, 125625, 17))
    End Function

    Public Shared Function GetString3706() As String
        Return If(Cache(3706), DecodeString(3706, 125642, 46))
    End Function

    Public Shared Function GetString3707() As String
        Return If(Cache(3707), DecodeString(3707, 125688, 18))
    End Function

    Public Shared Function GetString3708() As String
        ' 3708 and 3712 both have length 47, at 125706 and 125830. Their starts are 124 apart,
        ' which is 47 + 15 + 44 + 18.
        Return If(Cache(3708), DecodeString(3708, 125706, 47))
    End Function

    Public Shared Function GetString3709() As String
        Return If(Cache(3709), DecodeString(3709, 125753, 15))
    End Function

    Public Shared Function GetString3710() As String
        Return If(Cache(3710), DecodeString(3710, 125768, 44))
    End Function

    Public Shared Function GetString3711() As String
        Return If(Cache(3711), DecodeString(3711, 125812, 18))
    End Function

    Public Shared Function GetString3712() As String
        Return If(Cache(3712), DecodeString(3712, 125830, 47))
    End Function

    Public Shared Function GetString3713() As String
        Return If(Cache(3713), DecodeString(3713, 125877, 17))
    End Function

    Public Shared Function GetString3714() As String
        Return If(Cache(3714), DecodeString(3714, 125894, 46))
    End Function

    Public Shared Function GetString3715() As String
        Return If(Cache(3715), DecodeString(3715, 125940, 17))
    End Function

    Public Shared Function GetString3716() As String
        ' 3716 closes the alternating run: 125957 + 46 = 126003, where 3717 starts with length 11.
        Return If(Cache(3716), DecodeString(3716, 125957, 46))
    End Function

    Public Shared Function GetString3717() As String
        Return If(Cache(3717), DecodeString(3717, 126003, 11))
    End Function

    Public Shared Function GetString3718() As String
        Return If(Cache(3718), DecodeString(3718, 126014, 24))
    End Function

    Public Shared Function GetString3719() As String
        Return If(Cache(3719), DecodeString(3719, 126038, 17))
    End Function

    Public Shared Function GetString3720() As String
        Return If(Cache(3720), DecodeString(3720, 126055, 16))
    End Function

    Public Shared Function GetString3721() As String
        ' 126071 + 9 = 126080, the start of 3722.
        Return If(Cache(3721), DecodeString(3721, 126071, 9))
    End Function

    Public Shared Function GetString3722() As String
        Return If(Cache(3722), DecodeString(3722, 126080, 18))
    End Function

    Public Shared Function GetString3723() As String
        Return If(Cache(3723), DecodeString(3723, 126098, 11))
    End Function

    Public Shared Function GetString3724() As String
        Return If(Cache(3724), DecodeString(3724, 126109, 37))
    End Function

    Public Shared Function GetString3725() As String
        Return If(Cache(3725), DecodeString(3725, 126146, 16))
    End Function

    Public Shared Function GetString3726() As String
        ' 126162 + 48 = 126210, the start of 3727.
        Return If(Cache(3726), DecodeString(3726, 126162, 48))
    End Function

    Public Shared Function GetString3727() As String
        Return If(Cache(3727), DecodeString(3727, 126210, 23))
    End Function

    Public Shared Function GetString3728() As String
        Return If(Cache(3728), DecodeString(3728, 126233, 7))
    End Function

    Public Shared Function GetString3729() As String
        ' 3729 has length 54 and ends at 126293, directly before 3730 at 126294.
        Return If(Cache(3729), DecodeString(3729, 126240, 54))
    End Function

    ''' <summary>
    ''' 88 is the longest length in this file. 3730 covers 126294 through 126381, and 3731 starts at
    ''' 126294 + 88 = 126382.
    ''' </summary>
    Public Shared Function GetString3730() As String
        Return If(Cache(3730), DecodeString(3730, 126294, 88))
    End Function

    Public Shared Function GetString3731() As String
        Return If(Cache(3731), DecodeString(3731, 126382, 41))
    End Function

    Public Shared Function GetString3732() As String
        ' Because the class is Friend, these Public Shared getters can be called only from code in
        ' the same assembly.
        Return If(Cache(3732), DecodeString(3732, 126423, 12))
    End Function

    Public Shared Function GetString3733() As String
        Return If(Cache(3733), DecodeString(3733, 126435, 51))
    End Function

    Public Shared Function GetString3734() As String
        Return If(Cache(3734), DecodeString(3734, 126486, 48))
    End Function

    Public Shared Function GetString3735() As String
        Return If(Cache(3735), DecodeString(3735, 126534, 13))
    End Function

    Public Shared Function GetString3736() As String
        Return If(Cache(3736), DecodeString(3736, 126547, 19))
    End Function

    Public Shared Function GetString3737() As String
        ' From 3737 to 3751, lengths alternate again, between a value of 50 to 54 and one of 9 to
        ' 14. Here 126566 + 54 = 126620, the start of 3738.
        Return If(Cache(3737), DecodeString(3737, 126566, 54))
    End Function

    Public Shared Function GetString3738() As String
        Return If(Cache(3738), DecodeString(3738, 126620, 10))
    End Function

    Public Shared Function GetString3739() As String
        Return If(Cache(3739), DecodeString(3739, 126630, 50))
    End Function

    Public Shared Function GetString3740() As String
        Return If(Cache(3740), DecodeString(3740, 126680, 11))
    End Function

    Public Shared Function GetString3741() As String
        Return If(Cache(3741), DecodeString(3741, 126691, 51))
    End Function

    Public Shared Function GetString3742() As String
        Return If(Cache(3742), DecodeString(3742, 126742, 14))
    End Function

    Public Shared Function GetString3743() As String
        ' 126756 + 54 = 126810, the start of 3744.
        Return If(Cache(3743), DecodeString(3743, 126756, 54))
    End Function

    Public Shared Function GetString3744() As String
        Return If(Cache(3744), DecodeString(3744, 126810, 11))
    End Function

    Public Shared Function GetString3745() As String
        Return If(Cache(3745), DecodeString(3745, 126821, 52))
    End Function

    Public Shared Function GetString3746() As String
        Return If(Cache(3746), DecodeString(3746, 126873, 9))
    End Function

    Public Shared Function GetString3747() As String
        Return If(Cache(3747), DecodeString(3747, 126882, 50))
    End Function

    Public Shared Function GetString3748() As String
        Return If(Cache(3748), DecodeString(3748, 126932, 10))
    End Function

    Public Shared Function GetString3749() As String
        Return If(Cache(3749), DecodeString(3749, 126942, 51))
    End Function

    Public Shared Function GetString3750() As String
        Return If(Cache(3750), DecodeString(3750, 126993, 10))
    End Function

    Public Shared Function GetString3751() As String
        ' 3751 ends that alternating run: 127003 + 52 = 127055. 3752 follows with length 48, where
        ' the pattern would have a short length.
        Return If(Cache(3751), DecodeString(3751, 127003, 52))
    End Function

    Public Shared Function GetString3752() As String
        Return If(Cache(3752), DecodeString(3752, 127055, 48))
    End Function

    ''' <summary>
    ''' 3753 has length 82, so it covers 127103 through 127184, and 3754 starts at 127185.
    ''' </summary>
    Public Shared Function GetString3753() As String
        Return If(Cache(3753), DecodeString(3753, 127103, 82))
    End Function

    Public Shared Function GetString3754() As String
        Return If(Cache(3754), DecodeString(3754, 127185, 35))
    End Function

    Public Shared Function GetString3755() As String
        Return If(Cache(3755), DecodeString(3755, 127220, 45))
    End Function

    Public Shared Function GetString3756() As String
        ' 127265 + 42 = 127307, the start of 3757.
        Return If(Cache(3756), DecodeString(3756, 127265, 42))
    End Function

    Public Shared Function GetString3757() As String
        Return If(Cache(3757), DecodeString(3757, 127307, 15))
    End Function

    Public Shared Function GetString3758() As String
        Return If(Cache(3758), DecodeString(3758, 127322, 20))
    End Function

    Public Shared Function GetString3759() As String
        Return If(Cache(3759), DecodeString(3759, 127342, 13))
    End Function

    Public Shared Function GetString3760() As String
        ' 127355 + 52 = 127407, the start of 3761.
        Return If(Cache(3760), DecodeString(3760, 127355, 52))
    End Function

    Public Shared Function GetString3761() As String
        Return If(Cache(3761), DecodeString(3761, 127407, 33))
    End Function

    Public Shared Function GetString3762() As String
        Return If(Cache(3762), DecodeString(3762, 127440, 47))
    End Function

    Public Shared Function GetString3763() As String
        Return If(Cache(3763), DecodeString(3763, 127487, 24))
    End Function

    Public Shared Function GetString3764() As String
        Return If(Cache(3764), DecodeString(3764, 127511, 17))
    End Function

    Public Shared Function GetString3765() As String
        Return If(Cache(3765), DecodeString(3765, 127528, 52))
    End Function

    Public Shared Function GetString3766() As String
        Return If(Cache(3766), DecodeString(3766, 127580, 15))
    End Function

    Public Shared Function GetString3767() As String
        ' 3767 has length 8 and covers 127595 through 127602.
        Return If(Cache(3767), DecodeString(3767, 127595, 8))
    End Function

    Public Shared Function GetString3768() As String
        Return If(Cache(3768), DecodeString(3768, 127603, 43))
    End Function

    Public Shared Function GetString3769() As String
        Return If(Cache(3769), DecodeString(3769, 127646, 16))
    End Function

    Public Shared Function GetString3770() As String
        Return If(Cache(3770), DecodeString(3770, 127662, 9))
    End Function

    Public Shared Function GetString3771() As String
        Return If(Cache(3771), DecodeString(3771, 127671, 44))
    End Function

    Public Shared Function GetString3772() As String
        Return If(Cache(3772), DecodeString(3772, 127715, 19))
    End Function

    Public Shared Function GetString3773() As String
        Return If(Cache(3773), DecodeString(3773, 127734, 12))
    End Function

    Public Shared Function GetString3774() As String
        ' 3774, 3778 and 3779 all have length 54. The last two are adjacent, so 127924 + 54 =
        ' 127978 and 127978 + 54 = 128032, the start of 3780.
        Return If(Cache(3774), DecodeString(3774, 127746, 54))
    End Function

    Public Shared Function GetString3775() As String
        ' 3775 and 3777 both have length 53, at 127800 and 127871. Their starts differ by 71,
        ' which is 53 + 18, with 3776 between them.
        Return If(Cache(3775), DecodeString(3775, 127800, 53))
    End Function

    Public Shared Function GetString3776() As String
        Return If(Cache(3776), DecodeString(3776, 127853, 18))
    End Function

    Public Shared Function GetString3777() As String
        Return If(Cache(3777), DecodeString(3777, 127871, 53))
    End Function

    Public Shared Function GetString3778() As String
        Return If(Cache(3778), DecodeString(3778, 127924, 54))
    End Function

    Public Shared Function GetString3779() As String
        Return If(Cache(3779), DecodeString(3779, 127978, 54))
    End Function

    ''' <summary>
    ''' 3780 has length 63: 128032 + 63 = 128095, the start of 3781.
    ''' </summary>
    Public Shared Function GetString3780() As String
        Return If(Cache(3780), DecodeString(3780, 128032, 63))
    End Function

    Public Shared Function GetString3781() As String
        Return If(Cache(3781), DecodeString(3781, 128095, 42))
    End Function

    Public Shared Function GetString3782() As String
        Return If(Cache(3782), DecodeString(3782, 128137, 14))
    End Function

    Public Shared Function GetString3783() As String
        ' 3781 and 3783 both have length 42, separated by 3782: 128095 + 42 + 14 = 128151.
        Return If(Cache(3783), DecodeString(3783, 128151, 42))
    End Function

    Public Shared Function GetString3784() As String
        Return If(Cache(3784), DecodeString(3784, 128193, 52))
    End Function

    Public Shared Function GetString3785() As String
        Return If(Cache(3785), DecodeString(3785, 128245, 28))
    End Function

    Public Shared Function GetString3786() As String
        ' 3786 and 3788 both have length 5, with 3787 of length 52 between them: 128273 + 5 + 52 =
        ' 128330.
        Return If(Cache(3786), DecodeString(3786, 128273, 5))
    End Function

    Public Shared Function GetString3787() As String
        Return If(Cache(3787), DecodeString(3787, 128278, 52))
    End Function

    Public Shared Function GetString3788() As String
        Return If(Cache(3788), DecodeString(3788, 128330, 5))
    End Function

    Public Shared Function GetString3789() As String
        Return If(Cache(3789), DecodeString(3789, 128335, 51))
    End Function

    Public Shared Function GetString3790() As String
        Return If(Cache(3790), DecodeString(3790, 128386, 31))
    End Function

    Public Shared Function GetString3791() As String
        Return If(Cache(3791), DecodeString(3791, 128417, 7))
    End Function

    Public Shared Function GetString3792() As String
        Return If(Cache(3792), DecodeString(3792, 128424, 11))
    End Function

    Public Shared Function GetString3793() As String
        Return If(Cache(3793), DecodeString(3793, 128435, 32))
    End Function

    Public Shared Function GetString3794() As String
        ' 128467 + 30 = 128497, the start of 3795.
        Return If(Cache(3794), DecodeString(3794, 128467, 30))
    End Function

    Public Shared Function GetString3795() As String
        Return If(Cache(3795), DecodeString(3795, 128497, 5))
    End Function

    ''' <summary>
    ''' Length 2 again: 128502 + 2 = 128504, the start of 3797.
    ''' </summary>
    Public Shared Function GetString3796() As String
        Return If(Cache(3796), DecodeString(3796, 128502, 2))
    End Function

    Public Shared Function GetString3797() As String
        Return If(Cache(3797), DecodeString(3797, 128504, 9))
    End Function

    Public Shared Function GetString3798() As String
        Return If(Cache(3798), DecodeString(3798, 128513, 12))
    End Function

    Public Shared Function GetString3799() As String
        ' 128525 + 49 = 128574, the start of 3800.
        Return If(Cache(3799), DecodeString(3799, 128525, 49))
    End Function

    Public Shared Function GetString3800() As String
        Return If(Cache(3800), DecodeString(3800, 128574, 31))
    End Function

    Public Shared Function GetString3801() As String
        Return If(Cache(3801), DecodeString(3801, 128605, 25))
    End Function

    ''' <summary>
    ''' 3802 has length 86, covering 128630 through 128715. 3803 starts at 128716.
    ''' </summary>
    Public Shared Function GetString3802() As String
        Return If(Cache(3802), DecodeString(3802, 128630, 86))
    End Function

    Public Shared Function GetString3803() As String
        ' 128716 + 46 = 128762, the start of 3804.
        Return If(Cache(3803), DecodeString(3803, 128716, 46))
    End Function

    Public Shared Function GetString3804() As String
        Return If(Cache(3804), DecodeString(3804, 128762, 37))
    End Function

    Public Shared Function GetString3805() As String
        ' 128799 + 46 = 128845, the start of 3806.
        Return If(Cache(3805), DecodeString(3805, 128799, 46))
    End Function

    ''' <summary>
    ''' Last entry in this file. It starts at 128845 with length 51, so the data it uses ends at
    ''' position 128895. Any entry added after it should start at 128896 to keep the chain unbroken.
    ''' </summary>
    Public Shared Function GetString3806() As String
        ' The 223 entries from 3584 through 3806 cover 128896 − 122629 = 6267 positions with no
        ' gap or overlap, because every start equals the previous start plus its length.
        Return If(Cache(3806), DecodeString(3806, 128845, 51))
    End Function

End Class
End Namespace
