namespace LorleLor.Math
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;

    /// <summary>
    /// Evaluates a formula such as "Me/100" or "([Ch1.Dev1.Tag1]+[Ch1.Dev1.Tag2])*0.5" with the
    /// variables added to the parser. Operators + - * / % ^, unary sign and parentheses; numbers use
    /// "." as decimal separator. A variable is a name of letters, digits, '_' and '.', or any text in
    /// square brackets; names are case-insensitive. A syntax error or an unknown variable gives NaN.
    /// </summary>
    public class DoubleParser
    {
        private Dictionary<string, double> m_variables = new Dictionary<string, double>(StringComparer.OrdinalIgnoreCase);
        private string m_text;
        private int m_pos;

        /// <summary>
        /// Adds the variable, or sets its value when it is already there.
        /// </summary>
        public void AddVariable(string name, double value)
        {
            m_variables[name] = value;
        }

        public void SetVariableValue(string name, double value)
        {
            m_variables[name] = value;
        }

        public void ClearVariables()
        {
            m_variables.Clear();
        }

        /// <summary>
        /// The distinct variable names of a formula, in order of appearance, brackets removed.
        /// </summary>
        public static List<string> GetVariables(string formula)
        {
            List<string> names = new List<string>();
            for (int i = 0; i < formula.Length; i++)
            {
                string name = null;
                if (formula[i] == '[')
                {
                    int end = formula.IndexOf(']', i);
                    if (end < 0)
                        break;
                    name = formula.Substring(i + 1, end - i - 1);
                    i = end;
                }
                else if (Char.IsLetter(formula[i]) || formula[i] == '_')
                {
                    int start = i;
                    while (i + 1 < formula.Length && IsNameChar(formula[i + 1]))
                        i++;
                    name = formula.Substring(start, i - start + 1);
                }
                else if (Char.IsDigit(formula[i]) || formula[i] == '.')
                {
                    // skip the whole number, exponent included, so "1e3" is no variable "e3"
                    while (i + 1 < formula.Length && (Char.IsLetterOrDigit(formula[i + 1]) || formula[i + 1] == '.'))
                        i++;
                }
                if (name != null && !names.Exists(n => String.Compare(n, name, true) == 0))
                    names.Add(name);
            }
            return names;
        }

        public double Evaluate(string formula)
        {
            m_text = formula;
            m_pos = 0;
            try
            {
                double result = ParseSum();
                SkipBlanks();
                return m_pos == m_text.Length ? result : Double.NaN;
            }
            catch (FormatException)
            {
                return Double.NaN;
            }
        }

        private static bool IsNameChar(char c)
        {
            return Char.IsLetterOrDigit(c) || c == '_' || c == '.';
        }

        private void SkipBlanks()
        {
            while (m_pos < m_text.Length && Char.IsWhiteSpace(m_text[m_pos]))
                m_pos++;
        }

        private bool Take(char c)
        {
            SkipBlanks();
            if (m_pos < m_text.Length && m_text[m_pos] == c)
            {
                m_pos++;
                return true;
            }
            return false;
        }

        private double ParseSum()
        {
            double value = ParseProduct();
            while (true)
            {
                if (Take('+'))
                    value += ParseProduct();
                else if (Take('-'))
                    value -= ParseProduct();
                else
                    return value;
            }
        }

        private double ParseProduct()
        {
            double value = ParsePower();
            while (true)
            {
                if (Take('*'))
                    value *= ParsePower();
                else if (Take('/'))
                    value /= ParsePower();
                else if (Take('%'))
                    value %= ParsePower();
                else
                    return value;
            }
        }

        private double ParsePower()
        {
            double value = ParseUnary();
            if (Take('^'))
                value = System.Math.Pow(value, ParsePower());
            return value;
        }

        private double ParseUnary()
        {
            if (Take('-'))
                return -ParseUnary();
            if (Take('+'))
                return ParseUnary();
            return ParseOperand();
        }

        private double ParseOperand()
        {
            if (Take('('))
            {
                double value = ParseSum();
                if (!Take(')'))
                    throw new FormatException();
                return value;
            }
            string name;
            if (Take('['))
            {
                int end = m_text.IndexOf(']', m_pos);
                if (end < 0)
                    throw new FormatException();
                name = m_text.Substring(m_pos, end - m_pos);
                m_pos = end + 1;
            }
            else if (m_pos < m_text.Length && (Char.IsLetter(m_text[m_pos]) || m_text[m_pos] == '_'))
            {
                int start = m_pos;
                while (m_pos < m_text.Length && IsNameChar(m_text[m_pos]))
                    m_pos++;
                name = m_text.Substring(start, m_pos - start);
            }
            else
            {
                int start = m_pos;
                while (m_pos < m_text.Length && (Char.IsDigit(m_text[m_pos]) || m_text[m_pos] == '.'))
                    m_pos++;
                if (m_pos < m_text.Length && (m_text[m_pos] == 'e' || m_text[m_pos] == 'E'))
                {
                    m_pos++;
                    if (m_pos < m_text.Length && (m_text[m_pos] == '+' || m_text[m_pos] == '-'))
                        m_pos++;
                    while (m_pos < m_text.Length && Char.IsDigit(m_text[m_pos]))
                        m_pos++;
                }
                return Double.Parse(m_text.Substring(start, m_pos - start), NumberStyles.Float, CultureInfo.InvariantCulture);
            }
            double v;
            if (!m_variables.TryGetValue(name, out v))
                throw new FormatException();
            return v;
        }
    }
}
