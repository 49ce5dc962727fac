/*
 * Builds the runtime message for a report: the constructor copies font and alignment settings from
 * a TextInputDetails record and turns its text into ErrorMessage by replacing brace-wrapped
 * placeholders with values from the script context. InterpretInputText splits the text on spaces
 * and passes each word holding both braces to IntpretVariable, which substitutes plan, course,
 * patient, user or clock values. The plan is taken from the context once, in the constructor, so
 * later substitutions resolve against the plan present at construction.
 */
using System;
using System.Linq;
using CYNOTEC.TPS.VisualScripting.ElementInterface;
using System.Windows.Controls;
using CYNOTEC.TPS.Common.Model.API;
using System.Windows;
using CYNOTEC.TPS.Common.Model.Types;
using TextInputAPExt;
using static TextInputAPExt.ViewModel.TextInputDesignViewModel;

namespace StructureDetailAP.ViewModels
{
    public class MessageViewModel
    {

        /// <summary>
        /// Kept for IntpretVariable, which reads the patient and current user from it at
        /// substitution time.
        /// </summary>
        ScriptContext _scriptContext;
        /// <summary>
        /// Holds the interpreted text; stays null when the input text is null or empty, because the
        /// constructor then sets nothing else either.
        /// </summary>
        public string ErrorMessage { get; set; }

        /// <summary>
        /// Null unless the context had a plan at construction; PlanId and CourseId then substitute
        /// as empty text.
        /// </summary>
        private PlanningItem _plan;

        private int _fontSize;
        private int _margin;
        private string _fontColor;
        private TextAlignment _textAlignment;
        private FontWeight _fontBold;
        private FontStyle _fontStyle;
        private TextDecorationCollection _fontUnderline;

        public int FontSize
        {
            get { return _fontSize; }
            set { _fontSize = value; }
        }

        public int Margin
        {
            get { return _margin; }
            set { _margin = value; }
        }

        public string FontColor
        {
            get { return _fontColor; } 
            set { _fontColor = value; }
        }

        public TextAlignment TextAlignment
        {
            get { return _textAlignment; } 
            set { _textAlignment = value; }
        }

        public FontWeight FontBold
        {
            get {  return _fontBold; }
            set { _fontBold = value; }
        }

        public FontStyle FontStyle
        {
            get { return _fontStyle; } 
            set { _fontStyle = value; }
        }

        public TextDecorationCollection FontUnderline
        {
            get { return _fontUnderline; }
            set { _fontUnderline = value; } 
        }








        public MessageViewModel(ScriptContext context, TextInputDetails textDetails)
        {
            _scriptContext = context;

            if(context.PlanSetup!=null) {
                _plan = context.PlanSetup;
            }

            // With empty text every style property keeps its default: size and margin stay 0 and
            // colour stays null.
            if(!String.IsNullOrEmpty(textDetails.InputText))
            {
                ErrorMessage = InterpretInputText(textDetails.InputText);
                FontSize = textDetails.FontSize;
                Margin = textDetails.Margin;
                FontColor = textDetails.FontColor;

                // Only the exact strings "Center" and "Right" are recognised; any other value,
                // including null, gives Left.
                TextAlignment = (textDetails.Alignment == "Center") ? TextAlignment.Center : (textDetails.Alignment == "Right") ? TextAlignment.Right : TextAlignment.Left;
                FontBold = (textDetails.bBold) ? FontWeights.Bold : FontWeights.Normal;
                FontStyle = textDetails.bItalic ? FontStyles.Italic : FontStyles.Normal;
                // A null collection means no decoration.
                FontUnderline = textDetails.bUnderline ? System.Windows.TextDecorations.Underline : null;
            }

        }

        /// <summary>
        /// Splitting on single spaces and padding each word with a space on both sides doubles the
        /// gap between words: "Hi {PatientId}" with patient id 123 becomes " Hi  123 ". Consecutive
        /// spaces produce empty words, and each adds two more spaces.
        /// </summary>
        public string InterpretInputText(string inputText)
        {
            var curString = String.Empty;

            foreach (var word in inputText.Split(' '))
            {
                var curWord = word;

                // check if word contains a variable, in which case it needs interpeting
                if (word.Contains(('{')) && word.Contains(('}')))
                    curWord = IntpretVariable(word);
                    
                curString += " " + curWord + " ";
            }

            return curString;
        }



        /// <summary>
        /// Only the first '{' and first '}' are used, so in "{PlanId}{X}" the second placeholder
        /// stays literal. Text around the braces is kept: "({PlanId})" with plan P1 becomes "(P1)".
        /// </summary>
        public string IntpretVariable(string word)
        {
            var startIndex = word.IndexOf('{');
            var finishIndex = word.IndexOf('}');

            // check for preceeding text
            var preword = String.Empty;
            if (startIndex != 0)
                preword = word.Substring(0, startIndex);

            // check for trailing text
            var postword = String.Empty;
            if(finishIndex!=(word.Length-1))
            {
                postword = word.Substring(finishIndex+1, word.Length-1 - finishIndex);
            }

            // bracket mismatch error catching
            if (startIndex > finishIndex)
                return word;

            // check for variables than need interpreting
            var variableWord = word.Substring(startIndex + 1, finishIndex - startIndex - 1);

            // Null values, such as a missing patient or user, concatenate as empty text, leaving
            // only the surrounding text.
            switch (variableWord)
            {
                case "PlanId":
                    return preword + _plan?.Id + postword;
                case "PatientId":
                    return preword + _scriptContext.Patient?.Id + postword;
                case "PatientName":
                    // Produces "Last, First"; the comma is left out when the first name is null or
                    // empty.
                    return preword + _scriptContext.Patient?.LastName + ((!String.IsNullOrEmpty(_scriptContext.Patient?.FirstName))?", ":"")+ _scriptContext.Patient?.FirstName + postword;
                case "CourseId":
                    // A plan that is not a PlanSetup yields an empty course id.
                    return preword + (_plan as PlanSetup)?.Course?.Id + postword;
                case "DOB":
                    return string.Format("{0}{1}{2}", preword, _scriptContext.Patient?.DateOfBirth, postword);
                case "UserId":
                    return preword + _scriptContext.CurrentUser?.Id + postword;
                case "UserName":
                    return preword + _scriptContext.CurrentUser?.Name + postword;
                case "DateTime":
                    // Current local time in the current culture's default format.
                    return preword + System.DateTime.Now.ToString() + postword;

            }

            // An unknown name returns the whole word inside one more pair of braces, so "{Foo}"
            // becomes "{{Foo}}".
            return "{" + word + "}";


        }




    }
}
