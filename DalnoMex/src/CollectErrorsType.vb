' Defines the CollectErrorsType codes for data collection, numbered in declaration order from 0:
' Collect_Errors is 0, Collect_Info_Messages 10 and Collect_Errors_None, the last, 16.
Imports ADODB

#Region "Constants"

Public Enum CollectErrorsType
    Collect_Errors
    Collect_Err_General
    Collect_Err_Create_Database
    Collect_Err_General_Table
    Collect_Err_Read_Table
    Collect_Err_Save_Exception
    Collect_Err_Save_Files
    Collect_Err_GrowthDay
    Collect_Err_CopyData
    Collect_Err_Update_Database
    Collect_Info_Messages             'Not an Error but a message!
    Collect_Info_No_Table_Selected_For_Files
    Collect_Err_Update_Indexes
    Collect_Err_Load_DB_To_Table
    Collect_Err_LoadDataToFastDataTable
    Collect_Err_LoadCollectDataToDatabase
    Collect_Errors_None
End Enum

#End Region
