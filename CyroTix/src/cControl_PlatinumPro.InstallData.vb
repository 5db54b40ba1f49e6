' Loads a controller's install (program) configuration, mirrors selected flags into the persisted
' global settings, and then decides which tables and hot keys the controller exposes. The function
' re-reads the configuration from the controller only when the configurator reports that the
' ControllerProgramConfig signature has changed, or when no configuration is cached yet. After a
' successful read it saves the signature, copies each flag into config_set.global_set, rebuilds
' the table factory, and pushes the data to the configurator. It then uses the cached data, the
' controller type and the tables' memory version to add entries to, or remove them from,
' m_listStrTablesWithSetPoint and m_listStrHotHeysCaptionKeys.
Imports DalnoMex
Imports PlatinumPro


Partial Public Class cControl_PlatinumPro
    Inherits BasePlatinumController


    ''' <summary>
    ''' Returns True only when configuration data is cached and all the list adjustments finish
    ''' without an exception. It returns False when no data was ever loaded or when the list step
    ''' throws. An exception while copying the freshly read data is logged and rethrown as a new
    ''' exception with a fixed message.
    ''' </summary>
    Private Function LoadControllrtInstallData() As Boolean
        ' A reload is skipped when the stored signature still matches and data is already cached.
        ' In that case only the table and hot-key part further down runs.
        If m_objConfigurator.SignatureHasChanged(SignatureType.ControllerProgramConfig) OrElse m_objProgramConfigData Is Nothing Then
            Dim objPlatinumProProgramConfig As New ProgramConfig
            'Copy From Controller to objControllerProgramConfig
            ReadProgramConfigFromController(objPlatinumProProgramConfig)
            ' If the read failed, the previously cached m_objProgramConfigData, which may be
            ' Nothing, is left as it was.
            If m_boolLoadConfigProcessSucceded Then
                Try
                    ' The signature is recorded before any of the mirroring below runs. Once it
                    ' matches, the next call will skip the reload while m_objProgramConfigData is
                    ' set.
                    m_objConfigurator.SaveSignature(SignatureType.ControllerProgramConfig)
                    m_objProgramConfigData = objPlatinumProProgramConfig.ConfigData

                    ' Flag mirroring and the table factory rebuild happen only from memory version
                    ' 15 on. For older controllers, only UpdateConfiguration at the end of this
                    ' block runs.
                    If m_intControllerMemoryVersion >= 15 Then
                        ' Each mirrored flag follows the same rule. A zero or false value from the
                        ' controller always writes zero and saves, even if zero is already stored.
                        ' A nonzero value saves only when it differs from the stored one. For
                        ' example, stored 2 and read 2 means no save, while stored 2 and read 3
                        ' means store 3, save, and mark the switch as changed.
                        If m_objProgramConfigData.SwitchChangeFlag = 0 Then
                            config_set.global_set.SwitchChangeFlag = 0
                            config_set.Save()
                        Else
                            If config_set.global_set.SwitchChangeFlag = m_objProgramConfigData.SwitchChangeFlag Then

                            Else
                                config_set.global_set.SwitchChangeFlag = m_objProgramConfigData.SwitchChangeFlag
                                config_set.Save()
                                ' This field is only ever set to True here. A change is reported,
                                ' but no reset happens in this method.
                                m_boolIsSwitchChanged = True
                            End If
                        End If

                        ' The reminder flag is mirrored only before the first load session has
                        ' completed. It is kept per controller, indexed by m_intControllerNumber,
                        ' unlike the global flags around it.
                        If DoneFirstLoadSession = False Then
                            If m_objProgramConfigData.TempReminderFlag = 0 Then
                                config_set.global_set.TempReminderFlag(m_intControllerNumber) = 0
                                config_set.Save()
                            Else
                                If config_set.global_set.TempReminderFlag(m_intControllerNumber) = m_objProgramConfigData.TempReminderFlag Then
                                Else
                                    config_set.global_set.TempReminderFlag(m_intControllerNumber) = m_objProgramConfigData.TempReminderFlag
                                    config_set.Save()
                                    ' This is set only when a nonzero reminder value differs from
                                    ' the stored one, mirroring the switch-change handling above.
                                    m_boolIsTempReminder = True
                                End If
                            End If
                        End If


                        ' The first tunnel level is mirrored with the zero/compare/save rule, but
                        ' no change flag is raised.
                        If m_objProgramConfigData.FirstTunnelLevel = 0 Then
                            config_set.global_set.FirstTunnelLevel = 0
                            config_set.Save()
                        Else
                            If config_set.global_set.FirstTunnelLevel = m_objProgramConfigData.FirstTunnelLevel Then
                            Else
                                config_set.global_set.FirstTunnelLevel = m_objProgramConfigData.FirstTunnelLevel
                                config_set.Save()
                            End If
                        End If

                        ' From memory version 24 the scale mode is taken from the ScaleModeBro
                        ' field, and before that from ScaleMode. Both land in the same global
                        ' ScaleMode setting.
                        If m_intControllerMemoryVersion >= 24 Then
                            If m_objProgramConfigData.ScaleModeBro = ScaleModeBro.None Then
                                config_set.global_set.ScaleMode = 0
                                config_set.Save()
                            Else
                                If config_set.global_set.ScaleMode = m_objProgramConfigData.ScaleModeBro Then
                                Else
                                    config_set.global_set.ScaleMode = m_objProgramConfigData.ScaleModeBro
                                    config_set.Save()
                                End If
                            End If
                        Else
                            If m_objProgramConfigData.ScaleMode = ScaleMode.None Then
                                config_set.global_set.ScaleMode = 0
                                config_set.Save()
                            Else
                                If config_set.global_set.ScaleMode = m_objProgramConfigData.ScaleMode Then
                                Else
                                    config_set.global_set.ScaleMode = m_objProgramConfigData.ScaleMode
                                    config_set.Save()
                                End If
                            End If
                        End If


                        ' FeedScaleFlag is a Boolean, so False plays the role the zero value plays
                        ' for the numeric flags.
                        If m_objProgramConfigData.FeedScaleFlag = False Then
                            config_set.global_set.FeedScaleFlag = False
                            config_set.Save()
                        Else
                            If config_set.global_set.FeedScaleFlag = m_objProgramConfigData.FeedScaleFlag Then
                            Else
                                config_set.global_set.FeedScaleFlag = m_objProgramConfigData.FeedScaleFlag
                                config_set.Save()
                            End If
                        End If

                        ' FeedArea and EnableChill come as YES_NO values but are stored in Boolean
                        ' settings. The comparison and assignment rely on implicit conversion
                        ' between the enum and Boolean.
                        If m_objProgramConfigData.FeedArea = YES_NO.NO Then
                            config_set.global_set.FeedAreaFlag = False
                            config_set.Save()
                        Else
                            If config_set.global_set.FeedAreaFlag = m_objProgramConfigData.FeedArea Then
                            Else
                                config_set.global_set.FeedAreaFlag = m_objProgramConfigData.FeedArea
                                config_set.Save()
                            End If
                        End If


                        If m_objProgramConfigData.EnableChill = YES_NO.NO Then
                            config_set.global_set.EnableChillFlag = False
                            config_set.Save()
                        Else
                            If config_set.global_set.EnableChillFlag = m_objProgramConfigData.EnableChill Then
                            Else
                                config_set.global_set.EnableChillFlag = m_objProgramConfigData.EnableChill
                                config_set.Save()
                            End If
                        End If


                        ' The advance feed flag exists only from memory version 22. Older
                        ' controllers leave the stored AdvanceFeedFlag untouched.
                        If m_intControllerMemoryVersion >= 22 Then
                            If m_objProgramConfigData.AdvanceFeed = False Then
                                config_set.global_set.AdvanceFeedFlag = False
                                config_set.Save()
                            Else
                                If config_set.global_set.AdvanceFeedFlag = m_objProgramConfigData.AdvanceFeed Then
                                Else
                                    config_set.global_set.AdvanceFeedFlag = m_objProgramConfigData.AdvanceFeed
                                    config_set.Save()
                                End If
                            End If
                        End If

                        ' FeedByQuantity has the same version 22 gate as AdvanceFeed, and the same
                        ' zero/compare/save rule.
                        If m_intControllerMemoryVersion >= 22 Then
                            If m_objProgramConfigData.FeedByQuantity = 0 Then
                                config_set.global_set.FeedByQuantity = 0
                                config_set.Save()
                            Else
                                If config_set.global_set.FeedByQuantity = m_objProgramConfigData.FeedByQuantity Then
                                Else
                                    config_set.global_set.FeedByQuantity = m_objProgramConfigData.FeedByQuantity
                                    config_set.Save()
                                End If
                            End If
                        End If

                        ' The factory is rebuilt from the controller type, the memory version cast
                        ' to TableVersion, and the newly read data. This way the tables it
                        ' produces match the current install configuration.
                        If (m_objTablesFactory IsNot Nothing) Then m_objTablesFactory = Nothing
                        m_objTablesFactory = New PlatinumPro.PlatinumProTableFactory(
                          m_enumControllerType,
                          CType(ControllerInfo.ControllerMemoryVersion, TableVersion),
                          m_objProgramConfigData)
                    End If


                    ' This runs on every successful reload, whatever the memory version, so the
                    ' configurator always holds the latest install data.
                    m_objConfigurator.UpdateConfiguration(ConfigurationType.ControllerInstall, m_objProgramConfigData)


                Catch ex As Exception
                    ' The full exception text goes to the error file. The caller receives only the
                    ' fixed message, because the original exception is not attached.
                    Utilities.WriteErrorToFile("PlatinumPro", "LoadControllrtInstallData", m_intControllerNumber, 0, ex.ToString(), 0, False, "", False)
                    Throw New Exception("While Copy Config Data to controller class!")
                End Try
            End If
        End If
        ' This also runs when the signature was unchanged, using the config data kept from an
        ' earlier call. If nothing was loaded (the read above failed), the method returns False.
        If m_objProgramConfigData Is Nothing = False Then
            ' Byte is enough as a counter as long as the silo group maximum stays within the range
            ' of Byte.
            Dim i As Byte
            ' Appends one 0.0F entry per silo slot to FeedInventory on every call, including calls
            ' where the signature was unchanged. For example, a maximum of 4 silos and an empty
            ' array gives four zeros, and the next call makes the array eight entries long. This
            ' loop sits outside the Try, so a failed cast here reaches the caller.
            For i = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("Silo", TypeOfIO.None)
                Me.m_objTablesConfigurator.FeedInventory = CType(Me.m_objTablesConfigurator.FeedInventory, Single()).Concat({0.0F}).ToArray
            Next
            ' Key 7 is removed first and added back only for tunnel level control. Switching the
            ' controller away from tunnel mode therefore drops the air status hot key on the next
            ' call.
            m_listStrHotHeysCaptionKeys.Remove(7)
            'TunnelLevel
            If m_objProgramConfigData.LevelControl = LevelControl.Tunnel Then
                If m_listStrHotHeysCaptionKeys.ContainsKey(7) = False Then
                    m_listStrHotHeysCaptionKeys.Add(7, "HK_AirStatus")
                End If
            End If
            'ref1 reminder

            Try
                ' From memory version 15 the reminder change is taken from TempReminderFlag, and
                ' before that from the older Reminder field.
                If Me.m_objTablesConfigurator.MemoryVersion >= Memory_Version.PlatinumPro_Ver_15 Then
                    m_floatTemperatueReminderChange = m_objProgramConfigData.TempReminderFlag
                Else
                    m_floatTemperatueReminderChange = m_objProgramConfigData.Reminder
                End If


                'ref1 set machane set point
                m_intControllerReferenceSetTemperature = m_objProgramConfigData.ThermostatTemperature
                ' The feed bin hot key is added for every type here. The Dairy type removes it
                ' again further down.
                If m_listStrHotHeysCaptionKeys.ContainsKey(8) = False Then
                    m_listStrHotHeysCaptionKeys.Add(8, "PP_FeedBin")
                End If
                ' Only the Farmaster and Dairy_Vent types get the zone inlet position hot key
                ' under key 10.
                If (m_enumControllerType = ControllerType.Platinum_Farmaster Or m_enumControllerType = ControllerType.Platinum_PP_Dairy_Vent) Then
                    If (m_listStrHotHeysCaptionKeys.ContainsKey(10)) = False Then
                        m_listStrHotHeysCaptionKeys.Add(10, "HK_ZoneInletPosition")
                    End If
                End If

                ' Breeder_Vent and Reserv_5 drop hot key 3 and the three light tables. They always
                ' get NaturalProgram, whatever the memory version.
                If (m_enumControllerType = ControllerType.Platinum_PP_Breeder_Vent Or m_enumControllerType = ControllerType.Reserv_5) Then
                    m_listStrHotHeysCaptionKeys.Remove(3)
                    If m_listStrTablesWithSetPoint.Contains("Light") Then m_listStrTablesWithSetPoint.Remove("Light")
                    If m_listStrTablesWithSetPoint.Contains("LightForFeedDaysNew") Then m_listStrTablesWithSetPoint.Remove("LightForFeedDaysNew")
                    If m_listStrTablesWithSetPoint.Contains("LightForNoFeedDaysNew") Then m_listStrTablesWithSetPoint.Remove("LightForNoFeedDaysNew")
                    m_listStrTablesWithSetPoint.Add("NaturalProgram")
                Else
                    ' For other types, versions 8 through 16 always add NaturalProgram. Other
                    ' versions remove it for the Breeder_Tunnel, HH_Breeder_Vent and Reserv_4
                    ' types and add it for the rest.
                    Select Case Me.m_objTablesConfigurator.MemoryVersion
                        Case Memory_Version.PlatinumPro_Ver_8 To Memory_Version.PlatinumPro_Ver_16
                            m_listStrTablesWithSetPoint.Add("NaturalProgram")
                        Case Else
                            Select Case m_enumControllerType
                                Case ControllerType.Platinum_PP_Breeder_Tunnel, ControllerType.Platinum_HH_Breeder_Vent, ControllerType.Reserv_4
                                    If m_listStrTablesWithSetPoint.Contains("NaturalProgram") Then m_listStrTablesWithSetPoint.Remove("NaturalProgram")
                                Case Else
                                    m_listStrTablesWithSetPoint.Add("NaturalProgram")
                            End Select
                    End Select
                    ' From memory version 8 this adds NaturalProgram again, for every type that
                    ' reached this branch.
                    If Me.m_objTablesConfigurator.MemoryVersion >= Memory_Version.PlatinumPro_Ver_8 Then
                        m_listStrTablesWithSetPoint.Add("NaturalProgram")
                    End If
                End If

                ' Dairy controllers lose the feed bin hot key added a few lines above.
                If m_enumControllerType = ControllerType.Platinum_PP_Dairy Then
                    m_listStrHotHeysCaptionKeys.Remove(8)
                End If
                ' All of the version-specific table selection below, including the type-dependent
                ' timer and natural program tables, applies only from memory version 5.
                If Me.m_objTablesConfigurator.MemoryVersion >= Memory_Version.PlatinumPro_Ver_5 Then

                    ' Each memory version band selects one alarm-setting table variant and adds
                    ' the same feed, water and light "New" tables. The range Cases depend on
                    ' Memory_Version values rising with the version. For example, version 20
                    ' matches the "Ver_20 To Ver_21" case and gets AlarmSettingTableVer6 and its
                    ' Layers table.
                    Select Case Me.m_objTablesConfigurator.MemoryVersion
                        Case 0 To Memory_Version.PlatinumPro_Ver_3
                            m_listStrTablesWithSetPoint.Remove("AlarmSetting")
                            m_listStrTablesWithSetPoint.Remove("FeedInventory")
                            m_listStrTablesWithSetPoint.Remove("WaterAndFeed")
                            m_listStrTablesWithSetPoint.Remove("LightForFeedDays")
                            m_listStrTablesWithSetPoint.Remove("LightForNoFeedDays")
                            m_listStrTablesWithSetPoint.Remove("WaterAndFeedQuantity")


                        ' Versions 4 to 15 use the first replacement alarm table, AlarmSettingNew.
                        ' Version 5 is the lowest version that reaches this Select.
                        Case Memory_Version.PlatinumPro_Ver_4 To Memory_Version.PlatinumPro_Ver_15
                            m_listStrTablesWithSetPoint.Add("AlarmSettingNew")
                            m_listStrTablesWithSetPoint.Add("FeedInventoryNew")
                            m_listStrTablesWithSetPoint.Add("WaterAndFeedNew")
                            m_listStrTablesWithSetPoint.Add("LightForFeedDaysNew")
                            m_listStrTablesWithSetPoint.Add("LightForNoFeedDaysNew")
                            m_listStrTablesWithSetPoint.Add("WaterAndFeedQuantityNew")

                        Case Memory_Version.PlatinumPro_Ver_16
                            m_listStrTablesWithSetPoint.Add("AlarmSettingTableVer3")
                            m_listStrTablesWithSetPoint.Add("FeedInventoryNew")
                            m_listStrTablesWithSetPoint.Add("WaterAndFeedNew")
                            m_listStrTablesWithSetPoint.Add("LightForFeedDaysNew")
                            m_listStrTablesWithSetPoint.Add("LightForNoFeedDaysNew")
                            m_listStrTablesWithSetPoint.Add("WaterAndFeedQuantityNew")
                        Case Memory_Version.PlatinumPro_Ver_17
                            m_listStrTablesWithSetPoint.Add("AlarmSettingTableVer4")
                            m_listStrTablesWithSetPoint.Add("FeedInventoryNew")
                            m_listStrTablesWithSetPoint.Add("WaterAndFeedNew")
                            m_listStrTablesWithSetPoint.Add("LightForFeedDaysNew")
                            m_listStrTablesWithSetPoint.Add("LightForNoFeedDaysNew")
                            m_listStrTablesWithSetPoint.Add("WaterAndFeedQuantityNew")

                        ' From version 18 each alarm table variant comes paired with a matching
                        ' "Layers" table.
                        Case Memory_Version.PlatinumPro_Ver_18 To Memory_Version.PlatinumPro_Ver_19
                            m_listStrTablesWithSetPoint.Add("AlarmSettingTableVer5")
                            m_listStrTablesWithSetPoint.Add("AlarmSettingTableVer5Layers")
                            m_listStrTablesWithSetPoint.Add("FeedInventoryNew")
                            m_listStrTablesWithSetPoint.Add("WaterAndFeedNew")
                            m_listStrTablesWithSetPoint.Add("LightForFeedDaysNew")
                            m_listStrTablesWithSetPoint.Add("LightForNoFeedDaysNew")
                            m_listStrTablesWithSetPoint.Add("WaterAndFeedQuantityNew")

                        Case Memory_Version.PlatinumPro_Ver_20 To Memory_Version.PlatinumPro_Ver_21
                            m_listStrTablesWithSetPoint.Add("AlarmSettingTableVer6")
                            m_listStrTablesWithSetPoint.Add("AlarmSettingTableVer6Layers")
                            m_listStrTablesWithSetPoint.Add("FeedInventoryNew")
                            m_listStrTablesWithSetPoint.Add("WaterAndFeedNew")
                            m_listStrTablesWithSetPoint.Add("LightForFeedDaysNew")
                            m_listStrTablesWithSetPoint.Add("LightForNoFeedDaysNew")
                            m_listStrTablesWithSetPoint.Add("WaterAndFeedQuantityNew")
                        Case Memory_Version.PlatinumPro_Ver_22
                            m_listStrTablesWithSetPoint.Add("AlarmSettingTableVer7")
                            m_listStrTablesWithSetPoint.Add("AlarmSettingTableVer7Layers")
                            m_listStrTablesWithSetPoint.Add("FeedInventoryNew")
                            m_listStrTablesWithSetPoint.Add("WaterAndFeedNew")
                            m_listStrTablesWithSetPoint.Add("LightForFeedDaysNew")
                            m_listStrTablesWithSetPoint.Add("LightForNoFeedDaysNew")
                            m_listStrTablesWithSetPoint.Add("WaterAndFeedQuantityNew")
                        Case Memory_Version.PlatinumPro_Ver_23
                            m_listStrTablesWithSetPoint.Add("AlarmSettingTableVer8")
                            m_listStrTablesWithSetPoint.Add("AlarmSettingTableVer8Layers")
                            m_listStrTablesWithSetPoint.Add("FeedInventoryNew")
                            m_listStrTablesWithSetPoint.Add("WaterAndFeedNew")
                            m_listStrTablesWithSetPoint.Add("LightForFeedDaysNew")
                            m_listStrTablesWithSetPoint.Add("LightForNoFeedDaysNew")
                            m_listStrTablesWithSetPoint.Add("WaterAndFeedQuantityNew")
                            ' Inside this case the version is exactly 23, so the nests, bird scale
                            ' and Ver24 tables are only actually added by the Case Else below.
                            If Me.m_objTablesConfigurator.MemoryVersion >= Memory_Version.PlatinumPro_Ver_24 Then
                                m_listStrTablesWithSetPoint.Add("NestsVer24")
                                m_listStrTablesWithSetPoint.Add("BirdScaleSetting")
                                m_listStrTablesWithSetPoint.Add("BirdWeight")
                            End If
                            If Me.m_objTablesConfigurator.MemoryVersion >= Memory_Version.PlatinumPro_Ver_25 Then
                                m_listStrTablesWithSetPoint.Add("WaterAndFeedVer24")
                                m_listStrTablesWithSetPoint.Add("LightForFeedDaysVer24")
                                m_listStrTablesWithSetPoint.Add("LightForNoFeedDaysVer24")
                                m_listStrTablesWithSetPoint.Add("WaterAndFeedQuantityVer24")
                            End If

                        ' Every version above 23 gets the Ver9 alarm tables plus nests, bird scale
                        ' and bird weight tables. From version 25 the four Ver24 feed, water and
                        ' light tables are added as well. For example, version 25 ends up with all
                        ' of these.
                        Case Else
                            m_listStrTablesWithSetPoint.Add("AlarmSettingTableVer9")
                            m_listStrTablesWithSetPoint.Add("AlarmSettingTableVer9Layers")
                            m_listStrTablesWithSetPoint.Add("FeedInventoryNew")
                            m_listStrTablesWithSetPoint.Add("WaterAndFeedNew")
                            m_listStrTablesWithSetPoint.Add("LightForFeedDaysNew")
                            m_listStrTablesWithSetPoint.Add("LightForNoFeedDaysNew")
                            m_listStrTablesWithSetPoint.Add("WaterAndFeedQuantityNew")
                            m_listStrTablesWithSetPoint.Add("NestsVer24")
                            m_listStrTablesWithSetPoint.Add("BirdScaleSetting")
                            m_listStrTablesWithSetPoint.Add("BirdWeight")
                            If Me.m_objTablesConfigurator.MemoryVersion >= Memory_Version.PlatinumPro_Ver_25 Then
                                m_listStrTablesWithSetPoint.Add("WaterAndFeedVer24")
                                m_listStrTablesWithSetPoint.Add("LightForFeedDaysVer24")
                                m_listStrTablesWithSetPoint.Add("LightForNoFeedDaysVer24")
                                m_listStrTablesWithSetPoint.Add("WaterAndFeedQuantityVer24")
                            End If

                    End Select

                    ' Types other than HH_Broiler, PP_Breeder_Tunnel, PP_Dairy and HH may get the
                    ' natural program table and hot key 12. The four listed types instead get the
                    ' minimum vent and temperature timer tables.
                    If m_enumControllerType <> ControllerType.Platinum_HH_Broiler And m_enumControllerType <> ControllerType.Platinum_PP_Breeder_Tunnel And m_enumControllerType <> ControllerType.Platinum_PP_Dairy And m_enumControllerType <> ControllerType.Platinum_HH Then
                        Select Case Me.m_objTablesConfigurator.MemoryVersion
                            ' Versions up to 6 add nothing here. Version 7 adds the natural
                            ' program only for Breeder_Vent and Reserv_5.
                            Case 0 To Memory_Version.PlatinumPro_Ver_6
                            Case Memory_Version.PlatinumPro_Ver_7
                                If m_enumControllerType = ControllerType.Platinum_PP_Breeder_Vent Or m_enumControllerType = ControllerType.Reserv_5 Then
                                    If m_listStrTablesWithSetPoint.Contains("NaturalProgram") = False Then m_listStrTablesWithSetPoint.Add("NaturalProgram")
                                    If m_listStrHotHeysCaptionKeys.ContainsKey(12) = False Then m_listStrHotHeysCaptionKeys.Add(12, "PP_Natural")
                                End If

                            ' From version 8, every type reaching this Select gets the natural
                            ' program, except the three breeder types listed. The Contains checks
                            ' keep repeated calls from adding the same entry twice.
                            Case Else
                                Select Case m_enumControllerType
                                    Case ControllerType.Platinum_PP_Breeder_Tunnel, ControllerType.Platinum_HH_Breeder_Vent, ControllerType.Reserv_4
                                        'no need to add
                                    Case Else
                                        If m_listStrTablesWithSetPoint.Contains("NaturalProgram") = False Then m_listStrTablesWithSetPoint.Add("NaturalProgram")
                                        If m_listStrHotHeysCaptionKeys.ContainsKey(12) = False Then m_listStrHotHeysCaptionKeys.Add(12, "PP_Natural")
                                End Select

                        End Select
                    Else
                        m_listStrTablesWithSetPoint.Add("MinimumVentTimer")
                        m_listStrTablesWithSetPoint.Add("TempTimerSetting")
                        ' The standard humidity treatment table is added for the four listed types
                        ' only from memory version 11.
                        If Me.m_objTablesConfigurator.MemoryVersion >= Memory_Version.PlatinumPro_Ver_11 Then
                            If m_listStrTablesWithSetPoint.Contains("HumidityTreatment_Standatd") = False Then m_listStrTablesWithSetPoint.Add("HumidityTreatment_Standatd")
                        End If
                    End If

                    ' WaterOnDemand is added for every type from version 11, but the Dairy check
                    ' just below removes it again.
                    If Me.m_objTablesConfigurator.MemoryVersion >= Memory_Version.PlatinumPro_Ver_11 Then
                        If m_listStrTablesWithSetPoint.Contains("WaterOnDemand") = False Then m_listStrTablesWithSetPoint.Add("WaterOnDemand")
                    End If

                End If

                ' This runs for all memory versions, so Dairy controllers never keep the water on
                ' demand table.
                If m_enumControllerType = ControllerType.Platinum_PP_Dairy Then
                    If m_listStrTablesWithSetPoint.Contains("WaterOnDemand") = True Then m_listStrTablesWithSetPoint.Remove("WaterOnDemand")
                End If

                ' From memory version 17, egg room, egg counter and feed scale hot keys and the
                ' matching tables are granted by controller type.
                If Me.m_objTablesConfigurator.MemoryVersion >= Memory_Version.PlatinumPro_Ver_17 Then
                    Select Case m_enumControllerType
                        Case ControllerType.Platinum_HH_Breeder_Vent, ControllerType.Reserv_6
                            If m_listStrTablesWithSetPoint.Contains("WaterAndFeedBre") = False Then m_listStrTablesWithSetPoint.Add("WaterAndFeedBre")
                            If m_listStrHotHeysCaptionKeys.ContainsKey(13) = False Then m_listStrHotHeysCaptionKeys.Add(13, "HK_EggRoomStatus")


                            ' For the HH breeder types, the feed scale hot key and program need
                            ' version 22 and an enabled AdvanceFeed flag. Version 23 and later use
                            ' the Mem23 program table instead of the plain one.
                            If Me.m_objTablesConfigurator.MemoryVersion >= Memory_Version.PlatinumPro_Ver_22 Then
                                If m_objProgramConfigData.AdvanceFeed = True Then
                                    If m_listStrHotHeysCaptionKeys.ContainsKey(11) = False Then _
                                m_listStrHotHeysCaptionKeys.Add(11, "HK_FeedScale")
                                    If Me.m_objTablesConfigurator.MemoryVersion >= Memory_Version.PlatinumPro_Ver_23 Then
                                        If m_listStrTablesWithSetPoint.Contains("FeedScaleProgram_Mem23") = False Then _
                                    m_listStrTablesWithSetPoint.Add("FeedScaleProgram_Mem23")
                                    Else
                                        If m_listStrTablesWithSetPoint.Contains("FeedScaleProgram") = False Then
                                            m_listStrTablesWithSetPoint.Add("FeedScaleProgram")
                                        End If
                                    End If

                                End If

                            End If
                        Case ControllerType.Platinum_PP_Dairy_Vent
                            If m_listStrHotHeysCaptionKeys.ContainsKey(14) = False Then m_listStrHotHeysCaptionKeys.Add(14, "HK_EggCounter")
                        ' Broiler types and PP_Breeder_Tunnel get the feed scale hot key
                        ' unconditionally. The choice of program table follows the same version 23
                        ' split.
                        Case ControllerType.Platinum_PP_Broiler_Tunnel, ControllerType.Platinum_PP_Broiler_Vent, ControllerType.Platinum_HH_Broiler, ControllerType.Platinum_PP_Breeder_Tunnel
                            If m_listStrHotHeysCaptionKeys.ContainsKey(11) = False Then m_listStrHotHeysCaptionKeys.Add(11, "HK_FeedScale")
                            If Me.m_objTablesConfigurator.MemoryVersion >= Memory_Version.PlatinumPro_Ver_23 Then
                                If m_listStrTablesWithSetPoint.Contains("FeedScaleProgram_Mem23") = False Then m_listStrTablesWithSetPoint.Add("FeedScaleProgram_Mem23")
                            Else
                                If m_listStrTablesWithSetPoint.Contains("FeedScaleProgram") = False Then m_listStrTablesWithSetPoint.Add("FeedScaleProgram")
                            End If

                        ' Broiler dairy types get the feed scale only with AdvanceFeed from
                        ' version 22, and always the plain FeedScaleProgram table. They always get
                        ' the egg room status key.
                        Case ControllerType.Platinum_PP_Broiler_Dairy, ControllerType.Platinum_HH_Broiler_Dairy
                            If Me.m_objTablesConfigurator.MemoryVersion >= Memory_Version.PlatinumPro_Ver_22 Then
                                If m_objProgramConfigData.AdvanceFeed = True Then
                                    If m_listStrHotHeysCaptionKeys.ContainsKey(11) = False Then _
                                m_listStrHotHeysCaptionKeys.Add(11, "HK_FeedScale")
                                    If m_listStrTablesWithSetPoint.Contains("FeedScaleProgram") = False Then _
                                m_listStrTablesWithSetPoint.Add("FeedScaleProgram")
                                End If
                            End If
                            If m_listStrHotHeysCaptionKeys.ContainsKey(13) = False Then m_listStrHotHeysCaptionKeys.Add(13, "HK_EggRoomStatus")

                    End Select
                End If


                ' The ammonia treatment table is added for every controller type from memory
                ' version 18.
                If Me.m_objTablesConfigurator.MemoryVersion >= Memory_Version.PlatinumPro_Ver_18 Then
                    If m_listStrTablesWithSetPoint.Contains("AmmoniaTreatment") = False Then _
                            m_listStrTablesWithSetPoint.Add("AmmoniaTreatment")

                End If
                ' The water meter hot key (key 15) is added for the listed types from version 20.
                ' The three cases after it match explicitly but change nothing.
                If Me.m_objTablesConfigurator.MemoryVersion >= Memory_Version.PlatinumPro_Ver_20 Then
                    Select Case m_enumControllerType
                        Case ControllerType.Platinum_PP_Broiler_Vent, ControllerType.Platinum_PP_Breeder_Tunnel, ControllerType.Platinum_HH_Breeder_Vent, ControllerType.Platinum_PP_Dairy_Vent, ControllerType.Reserv_6, ControllerType.Reserv_5, ControllerType.Reserv_4, ControllerType.Reserv_9
                            If m_listStrHotHeysCaptionKeys.ContainsKey(15) = False Then
                                m_listStrHotHeysCaptionKeys.Add(15, "HK_WaterMeter")
                            End If

                        Case ControllerType.Platinum_Farmaster_3
                        Case ControllerType.Platinum_PP_Diary_Forage_Scale
                        Case ControllerType.Platinum_Farmaster_1
                    End Select
                End If
                ' From memory version 22 every type gets the bird curve table. Only the HH breeder
                ' types also get the egg counter hot key here.
                If Me.m_objTablesConfigurator.MemoryVersion >= Memory_Version.PlatinumPro_Ver_22 Then
                    If m_listStrTablesWithSetPoint.Contains("BirdCurve") = False Then m_listStrTablesWithSetPoint.Add("BirdCurve")
                    Select Case m_enumControllerType
                        Case ControllerType.Platinum_HH_Breeder_Vent, ControllerType.Reserv_6
                            If m_listStrHotHeysCaptionKeys.ContainsKey(14) = False Then _
                                m_listStrHotHeysCaptionKeys.Add(14, "HK_EggCounter")
                    End Select
                End If
                ' True is reached only when every list step above completed without an exception.
                Return True

            Catch ex As Exception
                ' The error is logged and execution leaves the Try to return False. Any list
                ' changes made before the exception are kept.
                Utilities.WriteErrorToFile("PlatinumPro", "LoadControllrtInstallData", m_intControllerNumber, 0, ex.ToString(), 0, False, "", False)
                Exit Try
            End Try
        End If
        ' This is reached when there is no cached configuration, or when the list step above
        ' failed.
        Return False
    End Function

End Class
