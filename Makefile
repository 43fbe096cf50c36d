# One command builds everything and runs all tests: make test
# One command starts the desktop program:           make run
XUNIT   = $(HOME)/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
DOTNET  = dotnet build -nologo -v q -clp:NoSummary
TESTS   = 001_Dallerex/tests/bin/Debug/net48/Dallerex.Tests.dll \
          002_BillQuickCE2008/tests/bin/Debug/net48/BillQuickCE2008.Tests.dll
XVFB    = $(shell [ -n "$$DISPLAY" ] || echo xvfb-run -a)
DSSCE   = stubs/dssce/libdssce.so
# every output folder that loads Dallerex.dll gets the dssce stand-in beside it
DSSCE_TO = 001_Dallerex/src/bin/Debug/net48 001_Dallerex/tests/bin/Debug/net48 \
           002_BillQuickCE2008/src/bin/Debug/net48 002_BillQuickCE2008/tests/bin/Debug/net48
# the program's native stand-ins (kernel32, BQTimeLock90) go beside the program and its tests
NATIVE  = stubs/kernel32/libkernel32.so stubs/BQTimeLock90/libBQTimeLock90.so
NATIVE_TO = 002_BillQuickCE2008/src/bin/Debug/net48 002_BillQuickCE2008/tests/bin/Debug/net48

.PHONY: build test run device
build: $(DSSCE) $(NATIVE)
	$(DOTNET) 001_Dallerex/tests/Dallerex.Tests.csproj
	$(DOTNET) 002_BillQuickCE2008/tests/BillQuickCE2008.Tests.vbproj
	for d in $(DSSCE_TO); do if [ -d $$d ]; then cp --remove-destination $(DSSCE) $$d/; fi; done
	for d in $(NATIVE_TO); do cp $(NATIVE) $$d/; done

test: build
	rm -f TestResults.xml
	HOME=$$(mktemp -d) MONO_IOMAP=all $(XVFB) mono --debug $(XUNIT) $(TESTS) -noshadow -noappdomain -nologo -xml TestResults.xml

$(DSSCE): $(wildcard stubs/dssce/*.c stubs/dssce/*.h)
	gcc -O2 -Wall -shared -fPIC -o $@ $(filter %.c,$^) -lsqlite3 -lpthread -lm

stubs/kernel32/libkernel32.so: stubs/kernel32/kernel32.c
stubs/BQTimeLock90/libBQTimeLock90.so: stubs/BQTimeLock90/BQTimeLock90.c
$(NATIVE):
	gcc -O2 -Wall -shared -fPIC -o $@ $<

run: build
	MONO_IOMAP=all $(XVFB) mono 002_BillQuickCE2008/src/bin/Debug/net48/BillQuickCE2008.exe

# the device database \My Documents\BQCEDB9.sdf in $DSSCE_DEVICE_DIR, made through 001 (Mono's csharp
# shell): SqlCeDatabase.Create, then each statement of stubs/dssce/device-schema.sql
device: build
	cd 001_Dallerex/src/bin/Debug/net48 && csharp -r:Dallerex.dll -e 'var db = new Dallerex.DesktopSqlCe.SqlCeDatabase(new Dallerex.DesktopSqlCe.Pipe(), @"\My Documents\BQCEDB9.sdf"); db.GetPipe().OpenRAPI(); if (!db.Create(false)) throw new Exception("not created (is it there already?)"); foreach (var s in System.IO.File.ReadAllText("../../../../../stubs/dssce/device-schema.sql").Split(new[]{";"}, StringSplitOptions.None)) if (s.Trim() != "") new Dallerex.DesktopSqlCe.SqlCeCommand(s, new Dallerex.DesktopSqlCe.SqlCeConnection(db)).ExecuteNonQuery(); db.Close();'
