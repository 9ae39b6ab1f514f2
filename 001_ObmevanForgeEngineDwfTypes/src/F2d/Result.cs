/*
 * Status codes. Success is 0 and Waiting_For_Data is 1; each later member counts up by one, so
 * Minor_Version_Warning is 23. Undefined is -1.
 */
namespace Obmevan.ForgeEngine.Dwf.Types.F2d
{
	public enum Result : int
	{
		Success = 0,
		Waiting_For_Data = 1,
		/// <summary>
		/// The values from here on are implicit, so inserting a member renumbers every member that
		/// follows.
		/// </summary>
		Corrupt_File_Error,
		End_Of_File_Error,
		Unknown_File_Read_Error,
		Out_Of_Memory_Error,
		File_Already_Open_Error,
		No_File_Open_Error,
		File_Write_Error,
		File_Open_Error,
		Internal_Error,
		Not_A_DWF_File_Error,
		User_Requested_Abort,
		DWF_Version_Higher_Than_Toolkit,
		Unsupported_DWF_Opcode,
		Unsupported_DWF_Extension_Error,
		End_Of_DWF_Opcode_Found,
		File_Inconsistency_Warning,
		Toolkit_Usage_Error,
		Decompression_Terminated,
		File_Close_Error,
		Opcode_Not_Valid_For_This_Object,
		DWF_Package_Format,
		Minor_Version_Warning,
		Undefined = -1
	}

}
