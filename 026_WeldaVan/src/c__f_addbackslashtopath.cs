/*
 * Returns the path with a trailing backslash, adding one only when the last character is not
 * already a backslash: C:\temp becomes C:\temp\, while C:\temp\ comes back unchanged.
 */
using System;
using Sybase.PowerBuilder;

[PBGroup("f_addbackslashtopath",PBGroupType.FUNCTION,"","c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 abc 2. full build\\intnlobj.pbl",null,"dotnetxmlapi")]
internal class c__f_addbackslashtopath : Sybase.PowerBuilder.PBFunction_Object
{
	[PBFunction("f_addbackslashtopath",new String[] {"string"},PBModifier.Public,PBFunctionType.GlobalFunction)]
	public static PBString f_addbackslashtopath(PBString as_path)
	{
		PBString ls_path= PBString.DefaultValue;
		ls_path = as_path;
		// An empty path has no last character, so Right gives an empty string and the result is a
		// lone backslash.
		if((PBSystemFunctions.Right(ls_path,(PBLong)(new PBInt(1))) != new PBString("\\")))
		{
			ls_path = ls_path + new PBString("\\");
		}
		return ls_path;
	}
}
