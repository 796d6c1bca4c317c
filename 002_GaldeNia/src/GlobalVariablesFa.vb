''' <summary>
''' The Persian texts of the errorDic keys shown to the user; GlobalVariables holds the English
''' texts that go to the log. A class, not a module: a second module would make the bare errorDic
''' that other files read ambiguous.
''' </summary>
Public NotInheritable Class GlobalVariablesFa

    Private Shared _errorDic As New Dictionary(Of Integer, String)
    Public Shared Property errorDic As Dictionary(Of Integer, String)
        Get
            Return _errorDic
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            _errorDic = value
        End Set
    End Property

    ''' <summary>
    ''' Same keys and codes as GlobalVariables.FillErrorDic, for the keys shown to the user.
    ''' </summary>
    Public Shared Sub FillErrorDic()
        errorDic.Clear()
        errorDic.Add(1, "خطای 1001: کتابخانه فرمان های کنترلی پیدا نشد." & vbCrLf & "لطفا برنامه را دوباره نصب کنید")
        errorDic.Add(4, "خطای 1004: هنگام دسترسی به سرویس مربوطه خطایی رخ داد." & vbCrLf & "لطفا برنامه را با دسترسی ادمین اجرا کنید")
        errorDic.Add(7, "خطای 1007: فایل تنظیمات اکانت پیدا نشد." & vbCrLf & "لطفا برنامه را دوباره نصب کنید")
        errorDic.Add(14, "خطای 1014: نام کاربری و رمز عبور وارد نشده است." & vbCrLf & "لطفا ابتدا نام کاربری و رمز عبور را وارد کنید")
        errorDic.Add(15, "خطای 1015: کاربر اجازه نوشتن فایل تنظیمات را ندارد." & vbCrLf & "لطفا برنامه را با دسترسی ادمین اجرا کنید")
        errorDic.Add(17, "خطای 1017: مسیر فایل های تنظیمات نادرست است.")
        errorDic.Add(24, "خطای 1024: دسترسی غیرمجاز. فایل در حال استفاده است.")
        errorDic.Add(25, "خطای 1025: اتصال به سرور برای احراز هویت کاربر ممکن نشد." & vbCrLf & "لطفا اتصال اینترنت خود را بررسی کنید" & vbCrLf & "و تاریخ سیستم را نیز تنظیم کنید")
        errorDic.Add(31, "خطای 1031: کارت شبکه اترنتی که به کنسول وصل می شود پیدا نشد." & vbCrLf & "لطفا برنامه را دوباره اجرا کنید")
        errorDic.Add(32, "خطای 1032: هنگام اشتراک گذاری اتصال اینترنت خطای ناشناخته ای رخ داد." & vbCrLf & "لطفا دوباره تلاش کنید")
        errorDic.Add(35, "خطای 1035: کارت شبکه مجازی GaldeNia پیدا نشد." & vbCrLf & "کانکشن هوشمند آن را به صورت خودکار نصب خواهد کرد")
        errorDic.Add(45, "خطای 1045: هنگام خواندن فایل تنظیمات خطایی رخ داد." & vbCrLf & "پوشه پیدا نشد")
        errorDic.Add(51, "خطای 1051: هنگام خواندن فایل تنظیمات خطایی رخ داد." & vbCrLf & "مسیر بیش از حد طولانی است. لطفا برنامه را در مسیر کوتاه تری نصب کنید")
        errorDic.Add(60, "خطای 1060: فایل های لازم برای اشتراک گذاری پیدا نشد." & vbCrLf & "لطفا سوال متداول شماره 27 را مطالعه کنید")
        errorDic.Add(62, "خطای 1062: هنگام قفل کردن برنامه خطایی رخ داد." & vbCrLf & "لطفا خطا را برای ادمین ارسال کنید")
    End Sub
End Class
