/*
 * Holds one style property value directly, with no inheritance. The value starts at the
 * definition's default, is read and written as is, and always reports Local as its source. The
 * constructor registers the property with its container, and ClearValue restores the default.
 * Every parent, style and document callback is left empty, because the stored value never depends
 * on those sources.
 */
using Telerik.WinForms.Documents.History;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.Documents.Model.Styles
{
	internal class LocalStyleProperty<TValue, TPropertyContainer> : StylePropertyBase
		where TPropertyContainer : DocumentElementPropertiesBase
	{
		readonly StylePropertyDefinition<TValue, TPropertyContainer> propertyDefinition;

		TValue localValue;

		readonly TPropertyContainer propertyContainer;

		/// <summary>
		/// Export is needed only when the stored value differs from the definition's default by
		/// object.Equals; with a default of 0, a stored 0 gives false and a stored 5 gives true.
		/// </summary>
		internal override bool ShouldExport()
		{
			return !object.Equals(this.localValue, this.propertyDefinition.DefaultValue);
		}

		public override IStylePropertyDefinition PropertyDefinition
		{
			get
			{
				return this.propertyDefinition;
			}
		}
		public override RadValueSource ValueSource
		{
			get
			{
				return RadValueSource.Local;
			}
		}

		/// <summary>
		/// Both fields are set before RegisterStyleProperty, so the container receives a property
		/// whose value and definition are already in place.
		/// </summary>
		public LocalStyleProperty(TPropertyContainer propertyContainer, StylePropertyDefinition<TValue, TPropertyContainer> propertyDefinition)
		{
			this.localValue = propertyDefinition.DefaultValue;
			this.propertyContainer = propertyContainer;
			this.propertyDefinition = propertyDefinition;

			this.propertyContainer.RegisterStyleProperty(this);
		}

		public override void ClearValue()
		{
			this.localValue = this.propertyDefinition.DefaultValue;
		}

		/// <summary>
		/// Always true, because the value is held locally even when it equals the default.
		/// </summary>
		public override bool HasLocalValue()
		{
			return true;
		}

		public TValue GetValue()
		{
			return this.localValue;
		}

		/// <summary>
		/// The caller argument is not used; the stored value is returned unchanged.
		/// </summary>
		internal override object GetValueAsObject(DocumentElement initialValueEvaluationCaller = null)
		{
			return this.localValue;
		}

		internal override object GetValueOrDefaultAsObject()
		{
			return this.localValue;
		}

		/// <summary>
		/// The object is cast to TValue, so a value of another type throws InvalidCastException
		/// before anything is stored.
		/// </summary>
		internal override void SetValue(object value)
		{
			this.SetValue((TValue)value);
		}
		public void SetValue(TValue value)
		{
			this.localValue = value;
		}

		internal override void ParentChangingCallback()
		{

		}

		internal override void ParentChangedCallback()
		{

		}

		internal override void ParentStylePropertyChangedCallback(IStylePropertyDefinition propertyDefinition, object oldValue)
		{

		}

		internal override void ParentStyleChangingCallback()
		{

		}

		internal override void ParentStyleChangedCallback()
		{

		}

		internal override void LinkedStyleChangingCallback()
		{

		}

		internal override void LinkedStyleChangedCallback()
		{

		}

		internal override void LinkedStylePropertyValueChangedCallback(IStylePropertyDefinition propertyDefinition, object oldValue)
		{

		}

		internal override void StyleChangingCallback()
		{

		}

		internal override void StyleChangedCallback()
		{

		}

		internal override void StylePropertyValueChangingCallback(IStylePropertyDefinition propertyDefinition)
		{

		}

		internal override void StylePropertyValueChangedCallback(IStylePropertyDefinition propertyDefinition)
		{

		}

		internal override void DocumentChangedCallback()
		{

		}
	}
}
