/*
 * Base for class-level attributes that carry a named piece of logic: a subclass implements Invoke
 * against an entity and an argument array, and may describe its return type and named parameters,
 * both of which default to null here.
 */
using System;
using WeldaVan.BusinessObjects.Data;
using WeldaVan.BusinessObjects.Logic;
using System.Data.Common;
using System.Collections.Generic;

namespace WeldaVan.BusinessObjects.Attributes
{
    [AttributeUsage(AttributeTargets.Class)]
    public abstract class CommonLogicAttribute : System.Attribute
    {
        protected CommonLogicAttribute()
        {
        }

        public abstract object Invoke(Entity entity, object[] args);

        public virtual string MethodName
        {
            get
            {
                var name = this.GetType().Name;
                // Strips a trailing "Attribute", so a subclass named FooAttribute reports the
                // method name Foo.
                return name.EndsWith("Attribute")
                      ? name.Substring(0, name.Length - "Attribute".Length)
                      : name;
            }
        }

        public virtual Type ReturnType
        {
            get
            {
                return null;
            }
        }

        public virtual Dictionary<string, Type> Parameters
        {
            get
            {
                return null;
            }
        }
    }
}
