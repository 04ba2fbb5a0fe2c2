/*
 * Supplies a nonvisual object whose micro-help setter takes any text and reports success without
 * doing anything with it, along with the create and destroy lifecycle hooks and a conversion from
 * a PowerBuilder Any value.
 */
using Sybase.PowerBuilder;

[PBGroupAttribute("n_abs_uifeedbackcontroller", (PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 kmt 2. full build\\combase.pbl", null, "dotnetxmlapi")]
internal partial class c__n_abs_uifeedbackcontroller : PBNonVisualObject
{
	public c__n_abs_uifeedbackcontroller()
	{
		_init();
	}

	[PBFunctionAttribute("of_setmicrohelp", new string[] { "string" }, (PBModifier)0, (PBFunctionType)4)]
	public virtual PBInt of_setmicrohelp(PBString as_microhelp)
	{
		// The argument is ignored, so any text, whether empty or null, yields 1.
		return new PBInt(1);
	}

	// Events
	[PBEventAttribute("create")]
	public override void create()
	{
		base.create();

		this.TriggerEvent(new PBString("constructor"));
	}

	[PBEventAttribute("destroy")]
	public override void destroy()
	{
		this.TriggerEvent(new PBString("destructor"));

		base.destroy();
	}

	public static explicit operator c__n_abs_uifeedbackcontroller(PBAny av_value)
	{
		// An Any that holds an unbounded array is loaded into a fresh instance, and a load result
		// of zero or less gives null.
		if (av_value.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray la_values = (PBUnboundedAnyArray)av_value.Value;
			c__n_abs_uifeedbackcontroller lo_object = new c__n_abs_uifeedbackcontroller();
			if (lo_object.FromUnboundedAnyArray(la_values) > 0)
			{
				return lo_object;
			}
			return null;
		}
		return (c__n_abs_uifeedbackcontroller)av_value.Value;
	}
}
