''' <summary>
''' Groups enumerations used by the service interface: ServiceType lists the server functions by
''' name, and PhoneActivationStatus gives a phone license's state. Its phone_licensing_x member
''' matches the query string that BuildServiceURI appends.
''' </summary>
<CLSCompliant(True)> Public Class Enums
    Public Class Services
        ''' <summary>
        ''' Für das Inventar notwendig um die Funktionsdefinitionen 
        ''' auf der Obnorelwebseite zu aktualisieren!
        ''' </summary>
        Public Enum ServiceType
            ''' <summary>
            ''' NotSet is 0 and the remaining members count upward in declaration order. Inserting a
            ''' member therefore shifts every later value, which matters wherever these numbers are
            ''' stored or sent.
            ''' </summary>
            NotSet = 0

            timestamp

            server_vars

            get_app_version

            check_master_license
            check_master_license_V2017

            download_software_pack
            reload_license
            get_dump
            get_status
            import_data
            receive_data
            sync_lic
            db_backup
            download_file

            reload_poll_data
            reload_brand_param_salts
            reload_profiles

            import_accounts
            import_crm_accounts

            phone_licensing
            phone_licensing_x '' 2014-08-07
            phone_licensing_get_activation_key
            activate_license
            deactivate_license
            unregister_license
            unregister_phoneid
            license_phoneid_list

            '' 2016-5-24
            get_log

            '' temporäre Funktionen 2017
            tmp_update_phoneids_md5
            tmp_show_profiles
            tmp_show_bps
            tmp_get_anything
            tmp_response_shop_licenses
        End Enum
    End Class

    Public Class ActivationKey
        Public Enum PhoneActivationStatus
            ''' <summary>
            ''' Each value here is explicit, so reordering the members leaves their numbers
            ''' unchanged. Using -1 for NotSet leaves 0 free for Registered.
            ''' </summary>
            NotSet = -1
            Registered = 0
            Unregistered = 1
            TestLicense = 2
            Expired = 3
        End Enum
    End Class
End Class
