/*
 * Tells Entity's constructor to fill a property's default from a public static member of
 * TargetType rather than from a fixed DefaultValue.
 */
using System;

namespace WeldaVan.BusinessObjects.Attributes
{
    public class DynamicDefaultValueAttribute : Attribute
    {
        public Type TargetType { get; private set; }
        public string TargetName { get; private set; }
        public object Argument { get; private set; }

        public DynamicDefaultValueAttribute(Type targetType, string staticPropertyName)
        {
            this.TargetType = targetType;
            this.TargetName = staticPropertyName;
        }

        /// <summary>
        /// With a null arg, Entity looks up TargetName as a static property, not as a method.
        /// </summary>
        public DynamicDefaultValueAttribute(Type targetType, string methodName, object arg)
        {
            this.TargetType = targetType;
            this.TargetName = methodName;
            this.Argument = arg;
        }
    }
}
