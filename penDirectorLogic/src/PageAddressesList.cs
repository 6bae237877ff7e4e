using System;
using System.Collections.Generic;
using System.Collections;

using PStream = Evmetix.Live.PenAccess.Common.IPenStream;

namespace penDirectorLogic
{

    /// <summary>
    /// A Pen Address is of the following syntax:
    /// <para/>
    /// D.S.B.P
    /// <para/>
    ///where D = Domain, S = Shelf, B = Book and P = Page.           
    ///You can use "*" instead of any number in D.S.B.P. For example, "*.123.34.*"
    ///states that there is no domain number, Shelf = 123, Book = 34 and Page has 
    ///no number.
    /// </summary>
    public class WrongPageAddressException : ApplicationException
    {
        public WrongPageAddressException(string str)
            : base(string.Format("Failed to create page address from string:{0}", str))
        {

        }
    }
    
    /// <summary>
    /// Holds the five parts in slots 0 to 4, with -1 for "*". Four-part text (D.S.B.P) gets a 0
    /// in front, so domain, shelf, book and page are always in slots 1 to 4.
    /// </summary>
    public class PageAddress
    {
        //The content of the page address
        private int[] _address;

        public static int ASTERISK = -1;

        /// <summary>
        /// Parses a page address from its dotted string form.
        /// </summary>
        /// <param name="address"></param>
        public PageAddress(string address)
        {
            _address = new int[5];
            string[] strNumbers = address.Split('.');
            int index = 0;

            //If the number of dots is four in the page address, then domain is not important so we
            //set it to zero. In this address the purpose of the first char is a domain
            //<Domain>.<Shelf>.<Book>.<PGN>
            //*.*.*.* without domain
            //1.*.*.* with domain
            if (strNumbers.Length == 4)
                strNumbers = new string[] { "0", strNumbers[0], strNumbers[1], strNumbers[2], strNumbers[3] };

            // Only five-part input reaches the parsing loop; anything else throws.
            if (strNumbers.Length != 5)
                throw new WrongPageAddressException(address);

            bool gotAsterisk = false;
            foreach (string str in strNumbers)
            {
                try
                {
                    if (str == "*")
                    {
                        _address[index] = ASTERISK;
                        gotAsterisk = true;
                    }
                    else
                    {
                        _address[index] = int.Parse(str);
                    }

                    // Each part must be -1 ("*") or in 0 to 9999; a literal "-1" is accepted and
                    // treated as "*".
                    if (_address[index] < -1 ||
                        _address[index] > 9999)
                        throw new WrongPageAddressException(address);


                    //The asterisk was not the last element of the address
                    if (gotAsterisk && _address[index] != ASTERISK)
                        throw new WrongPageAddressException(address);

                    // Any parse error, including non-numeric parts, is rethrown as
                    // WrongPageAddressException.
                    index++;
                }
                catch (Exception)
                {
                    throw new WrongPageAddressException(address);
                }
            }
        }

        /// <summary>
        /// Logical comparison of the addreses.
        /// </summary>
        /// <param name="address"></param>
        /// <returns>true if the address was logically same</returns>
        public bool IslogicallyEqual(PageAddress address)
        {
            // Parts match when equal or when either side is "*", so the relation is symmetric but
            // not transitive.
            for (int i = 4; i >= 0; i--)
            {
                if (_address[i] != address._address[i] &&
                    _address[i] != ASTERISK && address._address[i] != ASTERISK)
                    return false;
            }

            return true;
        }

        public override string ToString()
        {
            // Slot 0, in front of the domain, is left out of the text form.
            return string.Format("{0}.{1}.{2}.{3}",
                _address[1], _address[2], _address[3], _address[4]);
        }

        /// <summary>
        /// Each property reads and writes the slot directly without range checks.
        /// </summary>
        public int Segment
        {
            get
            {
                return _address[0];
            }
            set
            {
                _address[0] = value;
            }
        }

        public int Shelf
        {
            get
            {
                return _address[2];
            }
            set
            {
                _address[2] = value;
            }
        }

        public int Book
        {
            get
            {
                return _address[3];
            }
            set
            {
                _address[3] = value;
            }
        }

        public int Page
        {
            get
            {
                return _address[4];
            }
            set
            {
                _address[4] = value;
            }
        }
    }

    /// <summary>
    /// The page address list stores the page addresses and offers some
    /// functionality to check some logical relations.
    /// </summary>
    public class PageAddressesList : IEnumerable
    {
        private List<PageAddress> _adresses;
        public int Count
        {
            get
            {
                if (_adresses == null)
                    return 0;
                return _adresses.Count;
            }
        }

        public PageAddress GetItem(int i)
        {
            return _adresses[i];
        }

        public PageAddressesList(string[] adresses)
        {
            _adresses = new List<PageAddress>();
            if (adresses == null)
                return;
            foreach (string ad in adresses)
            {
                _adresses.Add(new PageAddress(ad));
            }
        }

        public bool IncludesAddress(string address)
        {
            PageAddress pa = new PageAddress(address);
            return IncludesAddress(pa);
        }

        public bool IncludesAddress(PageAddress address)
        {
            foreach (PageAddress addr in _adresses)
            {
                if (address.IslogicallyEqual(addr))
                    return true;
            }
            return false;
        }

        public IEnumerator GetEnumerator()
        {
            return new PageAddressesListEnumerator(this);
        }

        /// <summary>
        /// Converts the present object into a string array
        /// </summary>
        /// <returns></returns>
        public string[] ToStringArray()
        {
            List<string> output = new List<string>();

            foreach (PageAddress ad in _adresses)
            {
                output.Add(ad.ToString());
            }

            return output.ToArray();
        }
    }

    /// <summary>
    /// Reads positions through GetItem, so it does not detect the list changing while it is being
    /// walked.
    /// </summary>
    class PageAddressesListEnumerator : IEnumerator
    {
        public PageAddressesListEnumerator(PageAddressesList collection)
        {
            _collection = collection;
        }

        private PageAddressesList _collection;
        private int _position = -1;

        public bool MoveNext()
        {
            _position++;
            return (_position < _collection.Count);
        }

        public void Reset()
        {
            _position = -1;
        }

        public object Current
        {
            get
            {
                return _collection.GetItem(_position);
            }
        }
    }
}
