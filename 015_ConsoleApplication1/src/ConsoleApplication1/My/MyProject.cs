/*
 * Hands out one MyApplication per thread. The static Application property asks a single shared
 * provider, and that provider keeps its instance in a thread-static field.
 */
namespace ConsoleApplication1.My
{
    using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.CompilerServices;
    using System;
    using System.CodeDom.Compiler;
    using System.ComponentModel;

    [StandardModule, HideModuleName, GeneratedCode("MyTemplate", "8.0.0.0")]
    internal sealed class MyProject
    {
        private static readonly ThreadSafeObjectProvider<MyApplication> m_AppObjectProvider = new ThreadSafeObjectProvider<MyApplication>();

        internal static MyApplication Application
        {
            get { return m_AppObjectProvider.GetInstance; }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        internal sealed class ThreadSafeObjectProvider<T> where T : new()
        {
            /// <summary>
            /// ThreadStatic gives each thread its own copy of this field, so two threads receive
            /// two separate instances.
            /// </summary>
            [ThreadStatic]
            private static T m_ThreadStaticValue;

            internal T GetInstance
            {
                get
                {
                    // The first read on each thread finds the field unset and creates the instance
                    // there; later reads on that thread return the same object.
                    if (m_ThreadStaticValue == null)
                    {
                        m_ThreadStaticValue = new T();
                    }
                    return m_ThreadStaticValue;
                }
            }
        }
    }
}
