// Type-generic class, that holds two variables that are type-generic
// to the class as well.  The type-specific assignments are done
// when the class instances are made.

using System;

namespace belnetor.MDE.Device.App
{
    class Generics<TYPE1, TYPE2, TYPE3, TYPE4>
    {
        private TYPE1 _var1;
        private TYPE2 _var2;
        private TYPE3 _var3;
        private TYPE4 _var4;

        public Generics(TYPE1 Var1, TYPE2 Var2, TYPE3 Var3, TYPE4 Var4)
        {
            _var1 = Var1;
            _var2 = Var2;
            _var3 = Var3;
            _var4 = Var4;
        }
        public TYPE1 Variable1
        {
            get { return _var1; }
            set { _var1 = value; }
        }
        public TYPE2 Variable2
        {
            get { return _var2; }
            set { _var2 = value; }
        }
        public TYPE3 Variable3
        {
            get { return _var3; }
            set { _var3 = value; }
        }
        public TYPE4 Variable4
        {
            get { return _var4; }
            set { _var4 = value; }
        }
    }
}
